Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' Every query goes through GetData, and values reach the SQL only as Npgsql parameters, never
    ''' by joining them into the text.
    ''' </summary>
    Public Class LaundryBLL

        ''' <summary>
        ''' Opens a new connection from the "CAS" connection string on each call and fills a fresh
        ''' table. The Using blocks close the connection even when Fill throws, and the exception
        ''' still reaches the caller. With no parameters, the array is empty and AddRange adds
        ''' nothing.
        ''' </summary>
        Private Function GetData(ByVal Sql As String, ByVal ParamArray Parameters() As NpgsqlParameter) As DataTable
            Dim dt As New DataTable
            Using Connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
                Using Command As New NpgsqlCommand(Sql, Connection)
                    Command.Parameters.AddRange(Parameters)
                    Using Adapter As New NpgsqlDataAdapter(Command)
                        Adapter.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function

        Public Function GetHospital(ByVal HoCode As String) As DataTable
            ' PostgreSQL returns these column names in lower case, and HospitalInformation still
            ' finds them as "HO_NAME" and "HO_ADDRESS" because DataRow lookup by column name
            ' ignores case.
            Return GetData("SELECT ho_name, ho_address FROM hospital WHERE ho_code = @HoCode", New NpgsqlParameter("HoCode", HoCode))
        End Function

        Public Function GetIssueAndRecieptBySlNo(ByVal HoCode As String, ByVal SlNo As Integer) As DataTable
            ' The header fields repeat on every detail row. The two conditional LEFT JOINs leave
            ' one side null, so COALESCE takes the department name for type 'D' and the outlet
            ' name otherwise. Filtering on both hospital and serial means a serial belonging to
            ' another hospital yields no rows.
            Return GetData("SELECT h.ird_refdate, h.irc_type, COALESCE(d.dpc_desc, o.ouc_desc) AS outletname, h.irc_code AS outletcode, h.irc_remarks, h.irn_serial, h.irc_transtype," &
                           " l.irn_list_serial, i.itemname, l.quantity, l.remarks" &
                           " FROM issue_receipt_hdr h JOIN issue_receipt_dtl l ON l.ho_code = h.ho_code AND l.irn_serial = h.irn_serial JOIN laundry_item i ON i.itemcode = l.itemcode" &
                           " LEFT JOIN department d ON h.irc_type = 'D' AND d.dpc_code = h.irc_code LEFT JOIN outlet o ON h.irc_type <> 'D' AND o.ouc_code = h.irc_code" &
                           " WHERE h.ho_code = @HoCode AND h.irn_serial = @SlNo ORDER BY l.irn_list_serial",
                           New NpgsqlParameter("HoCode", HoCode), New NpgsqlParameter("SlNo", SlNo))
        End Function

        Public Function GetLaundryMainStock() As DataTable
            ' Only main-store rows (location 'M') are read, with no hospital or code filter.
            Return GetData("SELECT i.itemname, i.item_type, s.lln_stock FROM laundry_stock s JOIN laundry_item i ON i.itemcode = s.itemcode" &
                           " WHERE s.lln_location = 'M' ORDER BY i.itemname")
        End Function

        Public Function GetLaundryDepartmentStock(ByVal Code As String) As DataTable
            ' An empty Code lists every department; any other value keeps only that department's
            ' rows.
            Return GetData("SELECT d.dpc_desc, i.itemname, i.item_type, s.lln_stock FROM laundry_stock s JOIN laundry_item i ON i.itemcode = s.itemcode" &
                           " JOIN department d ON d.dpc_code = s.lln_code WHERE s.lln_location = 'D' AND (@Code = '' OR d.dpc_code = @Code) ORDER BY d.dpc_desc, i.itemname",
                           New NpgsqlParameter("Code", Code))
        End Function

        Public Function GetLaundryNursingStationStock(ByVal Code As String) As DataTable
            ' The nursing station, theatre and others lookups differ only in the outlet type they
            ' pass on: N, T and O.
            Return GetOutletStock("N", Code)
        End Function

        Public Function GetLaundryTheatreStock(ByVal Code As String) As DataTable
            Return GetOutletStock("T", Code)
        End Function

        Public Function GetLaundryOthersStock(ByVal Code As String) As DataTable
            Return GetOutletStock("O", Code)
        End Function

        Private Function GetOutletStock(ByVal OutletType As String, ByVal Code As String) As DataTable
            ' All three outlet kinds are stored under location 'O', and ouc_type tells them apart.
            ' An empty Code returns every outlet of the requested type.
            Return GetData("SELECT o.ouc_desc, i.itemname, i.item_type, s.lln_stock FROM laundry_stock s JOIN laundry_item i ON i.itemcode = s.itemcode" &
                           " JOIN outlet o ON o.ouc_code = s.lln_code WHERE s.lln_location = 'O' AND o.ouc_type = @OutletType AND (@Code = '' OR o.ouc_code = @Code)" &
                           " ORDER BY o.ouc_desc, i.itemname",
                           New NpgsqlParameter("OutletType", OutletType), New NpgsqlParameter("Code", Code))
        End Function

        Public Function loadItemData(ByVal ItemCode As String, ByVal ItemName As String, ByVal ItemType As String, ByVal SearchText As String) As DataTable
            ' Each filter given as an empty string is skipped. ItemName must match exactly, while
            ' SearchText matches case-insensitively anywhere in the name, so "gown" finds "Nurse
            ' Gown".
            Return GetData("SELECT itemcode, itemname, item_type FROM laundry_item WHERE (@ItemCode = '' OR itemcode = @ItemCode) AND (@ItemName = '' OR itemname = @ItemName)" &
                           " AND (@ItemType = '' OR item_type = @ItemType) AND (@SearchText = '' OR itemname ILIKE '%' || @SearchText || '%') ORDER BY itemcode",
                           New NpgsqlParameter("ItemCode", ItemCode), New NpgsqlParameter("ItemName", ItemName),
                           New NpgsqlParameter("ItemType", ItemType), New NpgsqlParameter("SearchText", SearchText))
        End Function

        Public Function GetVenderOpenStock(ByVal VendorCode As String, ByVal StockDate As Date) As DataTable
            ' Opening stock per item is the sum of all movements on days strictly before
            ' StockDate, with balance equal to issued minus returned. For example, 4 issued and 1
            ' returned earlier gives a balance of 3. Rows are numbered in item code order.
            Return GetData("SELECT row_number() OVER (ORDER BY i.itemcode) AS slno, i.itemname, i.itemcode AS item_code, SUM(m.issued) AS issued," &
                           " SUM(m.""Return"") AS ""Return"", SUM(m.issued - m.""Return"") AS balance FROM (" & VendorMovements & ") m JOIN laundry_item i ON i.itemcode = m.itemcode" &
                           " WHERE m.""Date"" < @StockDate GROUP BY i.itemcode, i.itemname ORDER BY i.itemcode",
                           New NpgsqlParameter("VendorCode", VendorCode), New NpgsqlParameter("StockDate", StockDate.Date))
        End Function

        Public Function GetVenderStock(ByVal VendorCode As String, ByVal AfterDate As Date, ByVal BeforeDate As Date) As DataTable
            ' Returns per-day, per-item totals strictly between the two dates, with both ends
            ' excluded: After 30 Nov and Before 6 Dec covers 1 to 5 Dec. No running balance is
            ' computed here.
            Return GetData("SELECT m.""Date"", i.itemcode AS item_code, i.itemname, m.issued, m.""Return"" FROM (" & VendorMovements & ") m JOIN laundry_item i ON i.itemcode = m.itemcode" &
                           " WHERE m.""Date"" > @AfterDate AND m.""Date"" < @BeforeDate ORDER BY m.""Date"", i.itemcode",
                           New NpgsqlParameter("VendorCode", VendorCode), New NpgsqlParameter("AfterDate", AfterDate.Date), New NpgsqlParameter("BeforeDate", BeforeDate.Date))
        End Function

        ' A vendor's movements per day and item: issues to the vendor add to what it holds, returns take from it.
        Private Const VendorMovements As String = "SELECT h.uirvd_refdate AS ""Date"", l.itemcode, SUM(CASE h.transtype WHEN 'I' THEN l.quantity ELSE 0 END) AS issued," &
            " SUM(CASE h.transtype WHEN 'R' THEN l.quantity ELSE 0 END) AS ""Return"" FROM uniform_vendor_hdr h JOIN uniform_vendor_dtl l ON l.uirvn_serial = h.uirvn_serial" &
            " WHERE h.vendor_code = @VendorCode GROUP BY h.uirvd_refdate, l.itemcode"

        Public Function GetHeaderSearchResult(ByVal DocNo As Integer, ByVal FormName As String) As DataTable
            ' FormName picks the header query, and DocNo is matched on the serial alone, without a
            ' hospital filter.
            Select Case FormName
                Case "DressMakingRequestTailorHDR"
                    Return GetData("SELECT h.dmrd_refdate, h.dmrn_serial, t.tailorname, h.dmrc_remarks FROM dress_making_hdr h JOIN tailor t ON t.tailor_code = h.tailor_code" &
                                   " WHERE h.dmrn_serial = @DocNo", New NpgsqlParameter("DocNo", DocNo))
                Case "UniformIssueReturnVendorHDR"
                    Return GetData("SELECT h.uirvd_refdate, h.uirvn_serial, v.vendorname, h.uirvc_remarks FROM uniform_vendor_hdr h JOIN vendor v ON v.vendor_code = h.vendor_code" &
                                   " WHERE h.uirvn_serial = @DocNo", New NpgsqlParameter("DocNo", DocNo))
            End Select
            ' An unrecognised form name gives an empty table with no columns.
            Return New DataTable
        End Function

        ' Date.MinValue leaves that side of the reference date unbounded.
        Public Function GetDtlsSearchResult(ByVal DocNo As Integer, ByVal FormName As String, ByVal FromDate As Date, ByVal ToDate As Date) As DataTable
            ' Only ToDate needs this swap, because BETWEEN is inclusive and Date.MinValue as the
            ' upper bound would exclude every row, whereas Date.MinValue as FromDate already
            ' bounds nothing.
            If ToDate = Date.MinValue Then ToDate = Date.MaxValue
            ' Both queries share this one array and use all three names.
            Dim Parameters() As NpgsqlParameter = {New NpgsqlParameter("DocNo", DocNo), New NpgsqlParameter("FromDate", FromDate), New NpgsqlParameter("ToDate", ToDate)}
            Select Case FormName
                Case "DressMakingRequestTailorHDR"
                    Return GetData("SELECT l.slno, i.itemname, l.raw_material_qty AS rowmaterialqty, l.requiredqty, l.tailoringrate" &
                                   " FROM dress_making_hdr h JOIN dress_making_dtl l ON l.dmrn_serial = h.dmrn_serial JOIN laundry_item i ON i.itemcode = l.itemcode" &
                                   " WHERE h.dmrn_serial = @DocNo AND h.dmrd_refdate BETWEEN @FromDate AND @ToDate ORDER BY l.slno", Parameters)
                Case "UniformIssueReturnVendorHDR"
                    ' The quantity lands in issuedqty or returnedqty according to transtype, but
                    ' the amounts always use the full quantity. For example, 4 at wash 1.50 and
                    ' iron 0.50 gives 6.00, 2.00 and 8.00.
                    Return GetData("SELECT h.transtype, l.slno, i.itemname, CASE h.transtype WHEN 'I' THEN l.quantity ELSE 0 END AS issuedqty," &
                                   " CASE h.transtype WHEN 'R' THEN l.quantity ELSE 0 END AS returnedqty, l.washrate, l.ironingrate," &
                                   " l.quantity * l.washrate AS washamount, l.quantity * l.ironingrate AS ironamount, l.quantity * (l.washrate + l.ironingrate) AS totalmount" &
                                   " FROM uniform_vendor_hdr h JOIN uniform_vendor_dtl l ON l.uirvn_serial = h.uirvn_serial JOIN laundry_item i ON i.itemcode = l.itemcode" &
                                   " WHERE h.uirvn_serial = @DocNo AND h.uirvd_refdate BETWEEN @FromDate AND @ToDate ORDER BY l.slno", Parameters)
            End Select
            Return New DataTable
        End Function

    End Class

End Namespace
