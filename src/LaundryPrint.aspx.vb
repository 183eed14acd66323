Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Web

Partial Class Laundry_LaundryPrint
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs only on the first request for the page. Each query-string key is tested on its own, so
    ''' one URL can trigger several loaders. Every loader sets spTitle and assigns
    ''' PrintAreaDiv.InnerHtml, so when more than one key is present the loader called last decides
    ''' what is shown. The order is DocNo, the vendor date range, DoctrNo, UniformDoctrNo, then
    ''' ReqType.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Postbacks fall through this empty branch and no loader runs again.
        If (IsPostBack) Then
        Else
            Dim objGenFun As New GenFunction
            ' The session check comes before any loader. LoadOption later reads Session("HoCode"),
            ' and LoadVenderPrint calls CheckSession a second time.
            objGenFun.CheckSession()
            ' Request(...) looks the key up across the query string, form, cookies and server
            ' variables, and gives Nothing when the key is absent. An empty value still passes
            ' this test; LoadOption repeats the check with a trimmed length before it fetches
            ' anything.
            If IsNothing(Request("DocNo")) = False Then
                LoadOption(Request("DocNo"))
            End If

            ' All three keys must be present. The non-short-circuit And evaluates every test,
            ' which is harmless here because each one is a plain lookup. VName is also read by the
            ' vendor print but is not required here; when it is absent the vendor label is simply
            ' empty.
            If IsNothing(Request("Date1")) = False And
                IsNothing(Request("Date2")) = False And
                IsNothing(Request("VCode")) = False Then
                ' LoadVenderPrint takes its dates, vendor code and vendor name straight from
                ' Request, so the values checked here are the ones it parses.
                LoadVenderPrint()

            End If

            ' DoctrNo selects the print of a dress-making request sent to a tailor.
            If IsNothing(Request("DoctrNo")) = False Then
                LoadDressMakingRequests(Request("DoctrNo"))
            End If

            ' TransType is optional in the URL. When it is missing, Nothing is passed, and VB
            ' string equality treats Nothing as an empty string. The detail table then appears
            ' only when the first detail row's TRANSTYPE is empty.
            If IsNothing(Request("UniformDoctrNo")) = False Then
                LoadUniformIssueRecieptVendors(Request("UniformDoctrNo"), Request("TransType"))
            End If

            'LaundryStockRegister


            If IsNothing(Request("ReqType")) = False AndAlso Request("ReqType") = "LaundryStockRegister" Then
                ' AndAlso skips the comparison when ReqType is missing. Any value other than
                ' LaundryStockRegister produces no stock register.
                LoadStockDetails()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Renders one laundry issue or return document. The template is loaded and stamped with
    ''' hospital information. Then two separate Try blocks fill [Header] from the first row and
    ''' [List] from every row of the same result set, so a failure in the header still lets the item
    ''' list render. The document number used for the fetch is read from Request("DocNo") inside the
    ''' method.
    ''' </summary>
    Private Sub LoadOption(ByVal DocNo As String)
        Dim dt As New DataTable
        Dim strScript As String = ""
        Dim objPreAssBLL As New PAssessmentBLL
        Dim objPreAssDto As New PAssessmentDto
        Dim StringBuilder As New System.Text.StringBuilder
        Dim objGenFun As New GenFunction
        Dim objCriteria As New Criteria
        Dim DtSurgery As New List(Of AssessmentSurgeryDto)
        Dim DtInvestigation As New List(Of AssessmentInvestigationDto)
        Dim Rooms As New List(Of AssessmentRoomsDto)
        StringBuilder.Append("")
        Try
            spTitle.InnerText = "Laundry Issue Receipts"
            ' Server.MapPath("~") gives the application's physical root, so the template is
            ' expected at html\LaundryIssueReceiptPrint.htm under it. If the file is missing,
            ' OpenText throws, the outer Catch logs it, and PrintAreaDiv is left unchanged.
            Dim strPath As String = String.Concat(Server.MapPath("~"), "\html\")
            Dim file As New System.IO.FileInfo(strPath & "LaundryIssueReceiptPrint.htm")
            Dim strr As StreamReader = file.OpenText()
            ' The whole file is entity-decoded before any placeholder is replaced. Encoded markup
            ' in the template therefore becomes live HTML, and the bracketed tokens are searched
            ' for in the decoded text.
            strScript = Server.HtmlDecode(strr.ReadToEnd())
            strr.Close()
            ' HospitalInformation is handed the template before any of the bracketed tokens below
            ' are replaced.
            objGenFun.HospitalInformation(strScript, "")

            ' With an empty or blank DocNo neither section is built. [List] is still replaced with
            ' an empty string further down, but [Heading], [CurDate], [CurTime] and [Header] stay
            ' in the output as literal text, because their replacements happen only inside this
            ' block.
            If IsNothing(Request("DocNo")) = False AndAlso Request("DocNo").Trim.Length > 0 Then
                Dim oLaundryBLL As New LaundryBLL
                Dim RefDtSet As New DataTable
                Dim RecDtSet As New DataTable


                Try

                    strScript = strScript.Replace("[Heading]", "Laundry Issue/Recipts")



                    ' "dd/MM/yyyy" puts a two-digit day first, then a two-digit month. "hh:mm:ss
                    ' tt" is a 12-hour clock with the AM/PM designator, so 14:05:09 prints as
                    ' 02:05:09 PM.
                    strScript = strScript.Replace("[CurDate]", Format(Date.Now, "dd/MM/yyyy"))
                    strScript = strScript.Replace("[CurTime]", Format(Date.Now, "hh:mm:ss tt"))
                    ' Val parses the leading numeric part of DocNo: "125" gives 125, "12A" gives
                    ' 12, and text with no leading digits gives 0. That Double, together with the
                    ' session's HoCode, selects the document's rows. The same result set feeds
                    ' both the header and the item list.
                    RecDtSet = New LaundryBLL().GetIssueAndRecieptBySlNo(Session("HoCode"), Val(Request("DocNo")))

                    ' An empty result skips the header, so the [Header] token stays in the
                    ' template text.
                    If Not IsNothing(RecDtSet) And RecDtSet.Rows.Count > 0 Then
                        Dim FieldListToDisplay() As String = {"IRD_REFDATE", "IRC_TYPE", "OUTLETNAME", "OUTLETCODE", "IRC_REMARKS", "IRN_SERIAL"}
                        ' ToTable(True, ...) keeps only the distinct combinations of the six
                        ' header columns, and the header reads just the first one. The layout
                        ' therefore assumes every item row of a document carries the same
                        ' reference date, outlet, type, remarks and serial.
                        RefDtSet = RecDtSet.DefaultView.ToTable(True, FieldListToDisplay)


                        StringBuilder.AppendLine(" <table class='TableData commonTable' style='width:100%;'><tr>")
                        StringBuilder.AppendLine("<td>Reference Date</td>")
                        StringBuilder.AppendLine("<td>" & Format(RefDtSet.Rows(0)("IRD_REFDATE"), "dd/MM/yyyy") & "</td>")
                        StringBuilder.AppendLine("<td>Doc#</td>")
                        StringBuilder.AppendLine("<td>" & RefDtSet.Rows(0)("IRN_SERIAL").ToString() & "</td></tr>")
                        ' IRC_TYPE maps D to Department, N to Nursing station and T to Theatre.
                        ' Every other code, including an empty one, prints as Other Outlets. The
                        ' nested If operator evaluates only the branch it needs.
                        StringBuilder.AppendLine("<tr><td>" & If(RefDtSet.Rows(0)("IRC_TYPE") = "D", "Department", If(RefDtSet.Rows(0)("IRC_TYPE") = "N", "Nursing station", If(RefDtSet.Rows(0)("IRC_TYPE") = "T", "Theatre", "Other Outlets"))) & "</td>")
                        StringBuilder.AppendLine("<td>" & RefDtSet.Rows(0)("OUTLETNAME").ToString() & "</td>")
                        StringBuilder.AppendLine("<td>Trans Type</td>")
                        StringBuilder.AppendLine("<td>" & IIf(RecDtSet.Rows(0)("IRC_TRANSTYPE") = "I", "Issue", "Return") & "</td></tr>")
                        ' A DBNull remark becomes an empty string before HtmlEncode. A remark such
                        ' as a<b therefore prints as a&lt;b instead of opening a tag.
                        StringBuilder.AppendLine("<tr><td>Remarks</td><td style='white-space: normal; word-break: break-word;'>" & HttpUtility.HtmlEncode(IIf(Not IsDBNull(RefDtSet.Rows(0)("IRC_REMARKS")), RefDtSet.Rows(0)("IRC_REMARKS"), "")) & "</td></tr></table>")
                        strScript = strScript.Replace("[Header]", StringBuilder.ToString())
                        ' Clearing the builder lets the item table start from empty in the same
                        ' builder. If the header block failed part-way, the text already appended
                        ' is not cleared and ends up in front of the item table in [List].
                        StringBuilder.Clear()
                    End If
                Catch ex As Exception

                    Dim objGenFunc As New GenFunction
                    ' The failure is logged with the method name, the message and the raw URL, and
                    ' execution continues with the item list.
                    objGenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
                End Try
                Try
                    ' RecDtSet starts as an empty table. If the fetch above threw before assigning
                    ' it, the count is zero and no item table is built.
                    If RecDtSet.Rows.Count > 0 Then
                        StringBuilder.AppendLine(" <table class='TableData' cellspacing='0' cellpadding='5' rules='All' style='width:100%;border:1px solid #c1bebe;line-height: 20px;color: black;'><tr><th style='text-align: left;;width:2%;'>")
                        StringBuilder.AppendLine("Sl#</th>")
                        StringBuilder.AppendLine("<th style='text-align: left;width:30%;'>Item Name</th>")
                        StringBuilder.AppendLine("<th   style='text-align: right;;width:5%;'>Quantity</th>")
                        StringBuilder.AppendLine("<th  style='text-align: left;width:63%;'>Remarks</th></tr>")
                        ' TotalQty sums the Quantity of every printed row; rows of 3, 5 and 2 give
                        ' a total of 10. CType to Integer rounds a fractional quantity to the
                        ' nearest integer, with ties going to even, so 2.5 becomes 2. A DBNull
                        ' quantity throws and ends the loop, and the rows built so far stay in the
                        ' builder.
                        Dim TotalQty As Integer = 0
                        For Each r As DataRow In RecDtSet.Rows
                            StringBuilder.AppendLine("<tr>")
                            ' IRN_LIST_SERIAL is printed as stored, so the row numbering comes
                            ' from the data, not from this loop.
                            StringBuilder.AppendLine("<td  style='text-align: left;'>" & r("IRN_LIST_SERIAL") & "</td>")
                            StringBuilder.AppendLine("<td  style='text-align: left;'>" & r("ItemName") & "</td>")
                            StringBuilder.AppendLine("<td  style='text-align: right;'>" & r("Quantity") & "</td>")
                            StringBuilder.AppendLine("<td  style='text-align: left;white-space: normal;word-break: break-word;'> " & HttpUtility.HtmlEncode(r("Remarks").ToString()) & "</td>")
                            TotalQty = TotalQty + CType(r("Quantity"), Integer)
                            StringBuilder.AppendLine("</tr>")
                        Next

                        ' The total row has two cells against the four-column header, so the total
                        ' figure sits under Item Name.
                        StringBuilder.AppendLine("<tr><td>Total Qty :</td><td>" & TotalQty & "</td></tr>")
                        StringBuilder.AppendLine("</table>")
                    End If
                Catch ex As Exception
                    Dim objGenFunc As New GenFunction
                    objGenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
                End Try

            End If
            ' This runs whether or not a document was found. With no rows, [List] becomes an empty
            ' string.
            strScript = strScript.Replace("[List]", StringBuilder.ToString())

            ' Assigning InnerHtml replaces the whole print area, which is why a later loader in
            ' Page_Load overwrites this output.
            Me.PrintAreaDiv.InnerHtml = strScript
            StringBuilder.Clear()
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Prints a vendor register for the range Date1 to Date2 in two phases. The first Try shows the
    ''' vendor's opening stock as of Date1 in [Header]. The second replays each day's movements on
    ''' top of that opening stock, keeping a running balance per item in the in-memory OpeningStock
    ''' table. It writes one section per day with movements into [List]. DatFrom and DatTo are
    ''' shared by both phases.
    ''' </summary>
    Private Sub LoadVenderPrint()

        Dim Stock As New DataTable
        Dim strScript As String = ""
        Dim DatFrom As Date
        Dim DatTo As Date

        Dim objPreAssBLL As New PAssessmentBLL
        Dim objPreAssDto As New PAssessmentDto
        Dim StringBuilder As New System.Text.StringBuilder
        Dim objGenFun As New GenFunction
        Dim objCriteria As New Criteria
        Dim oLaundryBLL As New LaundryBLL
        StringBuilder.Append("")
        Try
            spTitle.InnerText = "Laundry Issue Receipts"
            Dim strPath As String = String.Concat(Server.MapPath("~"), "\html\")
            Dim file As New System.IO.FileInfo(strPath & "LaundryIssueReceiptPrint.htm")
            Dim strr As StreamReader = file.OpenText()
            strScript = Server.HtmlDecode(strr.ReadToEnd())
            strr.Close()
            objGenFun.HospitalInformation(strScript, "")
            strScript = strScript.Replace("[Heading]", "Vendor Issue/Return Register")
            strScript = strScript.Replace("[CurDate]", Format(Date.Now, "dd/MM/yyyy"))
            strScript = strScript.Replace("[CurTime]", Format(Date.Now, "hh:mm:ss tt"))

            ' Both dates must match dd/MM/yyyy. On failure an error dialog is scripted and Return
            ' leaves the whole method, so the second phase never runs and PrintAreaDiv is not
            ' assigned.
            If Not objGenFun.ConvertToDate(Request("Date1"), DatFrom, "dd/MM/yyyy") Then

                objGenFun.RunScript(Me, "ShowError('Error','Error On From Date ')", False)
                Return
            End If

            If Not objGenFun.ConvertToDate(Request("Date2"), DatTo, "dd/MM/yyyy") Then


                objGenFun.RunScript(Me, "ShowError('Error','Error On To Date ')", False)
                Return
            End If

            ' The opening stock is read as of DatFrom, the first day of the range.
            Stock = oLaundryBLL.GetVenderOpenStock(Request("VCode"), DatFrom)
            If Not IsNothing(Stock) AndAlso Stock.Rows.Count > 0 Then

                ' The vendor name comes from the query string and is HTML-encoded before it is
                ' written into the label.
                StringBuilder.AppendLine("<div><label style='    color: blue;    font-weight: bold;    font-size: 15px;'>Vendor :</label><label>" & HttpUtility.HtmlEncode(Request("VName")) & "</label></div>")
                ' InvariantCulture with the MMM pattern prints the month as an English
                ' abbreviation, whatever the server culture is.
                StringBuilder.AppendLine("<div><label style='    color: blue;    font-weight: bold;    font-size: 15px;'>Stock as on :</label><label>" & DatFrom.ToString("dd/MMM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</label></div>")

                StringBuilder.AppendLine("<table id='tblStock' class='TableData FS11 TableDataHover' style='width:100%;height: 29%;color: black;'>")

                StringBuilder.AppendLine("<tr class='TableHead' ><th> ")
                StringBuilder.AppendLine("<span>sl#</span>")
                StringBuilder.AppendLine("</th>")

                StringBuilder.AppendLine("<th style='' >")
                StringBuilder.AppendLine("<span>Item</span>")
                StringBuilder.AppendLine("</th>")

                StringBuilder.AppendLine("<th style='' >")
                StringBuilder.AppendLine("<span>Issued Qty</span>")
                StringBuilder.AppendLine("</th>")


                StringBuilder.AppendLine("<th style='' >")
                StringBuilder.AppendLine("<span>Received Qty</span></th>")

                StringBuilder.AppendLine("<th style='' >")
                StringBuilder.AppendLine("<span>Balance</span></th></tr>")

                For Each r As DataRow In Stock.Rows

                    StringBuilder.AppendLine("<tr>")


                    ' Slno here comes from the opening-stock rows. The day sections below number
                    ' their rows themselves.
                    StringBuilder.AppendLine("<td style='padding-right: 60px; width: 54px;' align='Center'>" & r("Slno") & "</td>")
                    StringBuilder.AppendLine("<td style='padding-right: 60px; width: 54px;' align='Left'>" & r("itemName") & "</td>")
                    StringBuilder.AppendLine("<td style='padding-right: 60px; width: 54px;' align='Right'>" & r("Issued") & "</td>")
                    StringBuilder.AppendLine("<td style='padding-right: 60px; width: 54px;' align='Right'>" & r("Return") & "</td>")
                    StringBuilder.AppendLine("<td style='padding-right: 60px; width: 54px;' align='Right'>" & r("Balance") & "</td>")
                    StringBuilder.AppendLine("</tr>")
                Next

                StringBuilder.AppendLine("</table>")


            Else
                ' With no opening stock, a warning dialog is scripted and a notice takes the
                ' table's place. The day-by-day phase still runs and can still list movements.
                objGenFun.RunScript(Me, "ShowError('Warning','No Opening Stock Found ')", False)
                StringBuilder.AppendLine("<h1 class='LGTitleShade' style='    font-size: 15px;'>No Previous Stock Found</h1>")
            End If
            ' The builder is cleared after filling [Header] so the day sections start from empty.
            strScript = strScript.Replace("[Header]", StringBuilder.ToString())
            StringBuilder.Clear()
        Catch ex As Exception
            ' A failure in phase one does not stop phase two. If the template read failed, DatFrom
            ' and DatTo still hold the default Date value. DatFrom.AddDays(-1) then throws, and
            ' the second Catch only logs.
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


        Try
            Dim FinalStock As New DataTable
            Dim Issues As New DataTable
            Dim OpeningStock As New DataTable
            objGenFun.CheckSession()
            ' The movement fetch spans from one day before DatFrom to one day after DatTo. The
            ' loop below visits only DatFrom through DatTo, so rows dated outside that span are
            ' never printed or added to a balance.
            Stock = oLaundryBLL.GetVenderStock(Request("VCode"), DatFrom.AddDays(-1), DatTo.AddDays(1))
            ' The opening stock is fetched again instead of reused from phase one, because Stock
            ' was overwritten by the movement fetch on the line above.
            FinalStock = oLaundryBLL.GetVenderOpenStock(Request("VCode"), DatFrom)
            ' The item list fixes which items are checked each day and the order in which they are
            ' printed. An item missing from it is never printed, even if it has movements.
            Issues = oLaundryBLL.loadItemData("", "", "", "")

            Dim DateCount As Date = DatFrom
            Dim openingrow As DataRow
            ' These columns are added without a type, so they hold strings. Balances are converted
            ' back with CType to Double each time they are read, so a stored "4" becomes 4.0.
            OpeningStock.Columns.Add("SlNo")
            OpeningStock.Columns.Add("ItemName")
            OpeningStock.Columns.Add("item_code")
            OpeningStock.Columns.Add("Issued")
            OpeningStock.Columns.Add("Return")
            OpeningStock.Columns.Add("Balance")
            ' OpeningStock is a working copy of the opening stock that the loop below updates in
            ' place, so balances carry over from one day to the next.
            For Each item As DataRow In FinalStock.Rows

                openingrow = OpeningStock.NewRow()
                openingrow("SlNo") = item("SlNo")
                openingrow("ItemName") = item("ItemName")
                openingrow("item_code") = item("item_code")
                openingrow("Issued") = item("Issued")
                openingrow("Return") = item("Return")
                openingrow("Balance") = item("Balance")

                OpeningStock.Rows.Add(openingrow)
                ' AcceptChanges only marks the copied row as unchanged; it does not affect the
                ' balances read later.
                OpeningStock.AcceptChanges()

            Next
            ' Both ends of the range are inclusive. If DatFrom is after DatTo, no day section is
            ' produced.
            While DateCount <= DatTo


                ' A day gets a section only when at least one movement row matches it. Days
                ' without movements print nothing and leave the carried balances unchanged. The
                ' concatenation turns DateCount into text, so the match depends on that text
                ' comparing equal to the Date column.
                If Stock.Select("[Date]='" & DateCount & "'").Count > 0 Then

                    StringBuilder.AppendLine("<br/>")

                    StringBuilder.AppendLine("<div clas='DivDtae UserName' style='color:black;'>" & DateCount.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</div>")
                    StringBuilder.AppendLine("<table id='tblStock' class='TableData FS11 TableDataHover' style='width:100%;height: 29%;color: black;'>")

                    StringBuilder.AppendLine("<tr class='TableHead' ><th> ")
                    StringBuilder.AppendLine("<span>sl#</span>")
                    StringBuilder.AppendLine("</th>")

                    StringBuilder.AppendLine("<th style='' >")
                    StringBuilder.AppendLine("<span>Item</span>")
                    StringBuilder.AppendLine("</th>")

                    StringBuilder.AppendLine("<th style='' >")
                    StringBuilder.AppendLine("<span>Issued Qty</span>")
                    StringBuilder.AppendLine("</th>")


                    StringBuilder.AppendLine("<th style='' >")
                    StringBuilder.AppendLine("<span>Received Qty</span></th>")

                    StringBuilder.AppendLine("<th style='' >")
                    StringBuilder.AppendLine("<span>Balance</span></th></tr>")


                    Dim DTBallance As New DataTable


                    Dim Bal As Double = 0
                    Dim ReturnedItem As DataRow
                    Dim IssuedItem As DataRow
                    Dim slno = 0
                    For i As Integer = 0 To Issues.Rows.Count - 1
                        ' ReturnedItem is this item's movement row for the day; when several rows
                        ' match, it is the first one.
                        ReturnedItem = Stock.Select("Date='" & DateCount & "' and item_Code='" & Issues.Rows(i)("ITEMCODE") & "' ").FirstOrDefault


                        ' IssuedItem is the item's running row in OpeningStock. The filter says
                        ' item_Code while the column is item_code; DataTable column lookup falls
                        ' back to a case-insensitive match, so the row is still found.
                        IssuedItem = OpeningStock.Select(" item_Code='" & Issues.Rows(i)("ITEMCODE") & "'").FirstOrDefault
                        If Not IsNothing(IssuedItem) Then


                            ' Three cases update the balance. With a running row and a non-zero
                            ' balance, a movement adds Issued and subtracts Return: a balance of
                            ' 10 with Issued 4 and Return 3 gives 11, and a later day with Issued
                            ' 0 and Return 5 gives 6. With a zero balance, the new value is Issued
                            ' minus Return, the same result as adding to zero. Without a running
                            ' row, a new row is added below.
                            If Not CType(IssuedItem("Balance"), Double) = 0 Then

                                If Not IsNothing(ReturnedItem) Then

                                    Bal = CType(IssuedItem("Balance"), Double) + CType(ReturnedItem("Issued"), Double) - CType(ReturnedItem("Return"), Double)
                                Else
                                    Bal = CType(IssuedItem("Balance"), Double)
                                End If

                                ' Writing the value back into OpeningStock is what carries this
                                ' balance into the next day's sections.
                                IssuedItem("Balance") = Bal
                            Else
                                ' A zero balance with no movement that day is left as it is.
                                If Not IsNothing(ReturnedItem) Then
                                    Bal = CType(ReturnedItem("Issued"), Double) - CType(ReturnedItem("Return"), Double)
                                    IssuedItem("Balance") = Bal
                                End If

                            End If


                        Else
                            ' An item absent from the opening stock gets a running row only on its
                            ' first day with a movement, and its SlNo is blank. From then on the
                            ' Select above finds it, and it follows the non-zero or zero rules.
                            If Not IsNothing(ReturnedItem) Then
                                Bal = CType(ReturnedItem("Issued"), Double) - CType(ReturnedItem("Return"), Double)
                                Dim row = OpeningStock.NewRow()
                                row("SlNo") = ""
                                row("ItemName") = ReturnedItem("itemName")
                                row("item_code") = ReturnedItem("item_code")
                                row("Issued") = ReturnedItem("Issued")
                                row("Return") = ReturnedItem("Return")
                                row("Balance") = Bal
                                OpeningStock.Rows.Add(row)
                            End If

                        End If
                        ' Only items that moved this day are printed. The Balance cell shows the
                        ' running balance after that day's movement. slno restarts at 1 in each
                        ' day's section.
                        If Not IsNothing(ReturnedItem) Then
                            slno += 1

                            StringBuilder.AppendLine("<tr>")

                            StringBuilder.AppendLine("<td style='padding-right: 60px; width: 54px;' align='Center'>" & slno & "</td>")
                            StringBuilder.AppendLine("<td style='padding-right: 60px; width: 54px;' align='Left'>" & ReturnedItem("itemName") & "</td>")
                            StringBuilder.AppendLine("<td style='padding-right: 60px; width: 54px;' align='Right'>" & ReturnedItem("Issued") & "</td>")
                            StringBuilder.AppendLine("<td style='padding-right: 60px; width: 54px;' align='Right'>" & ReturnedItem("Return") & "</td>")
                            StringBuilder.AppendLine("<td style='padding-right: 60px; width: 54px;' align='Right'>" & Bal & "</td>")
                            StringBuilder.AppendLine("</tr>")
                        End If

                        ' Every path that reaches the printed row assigns Bal first; resetting it
                        ' here keeps the value from carrying into the next item.
                        Bal = 0
                        FinalStock.AcceptChanges()
                    Next


                    slno = 0
                    StringBuilder.AppendLine("</table>")
                End If

                DateCount = DateCount.AddDays(1)
            End While

            ' If no day had movements, [List] becomes empty and only the opening stock is shown.
            strScript = strScript.Replace("[List]", StringBuilder.ToString())

            Me.PrintAreaDiv.InnerHtml = strScript
            StringBuilder.Clear()
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Renders a dress-making request sent to a tailor. Header fields from the header query go into
    ''' [Header], and one row per requested item goes into [List]. It uses the same template and the
    ''' same two-Try layout as LoadOption, so a header failure does not stop the item table. The
    ''' request number is read from Request("DoctrNo").
    ''' </summary>
    Private Sub LoadDressMakingRequests(ByVal DoctrNo As String)
        Dim dt As New DataTable
        Dim strScript As String = ""

        Dim StringBuilder As New System.Text.StringBuilder
        Dim objGenFun As New GenFunction
        StringBuilder.Append("")

        Try
            spTitle.InnerText = "Dress Making Requests to Tailor"
            Dim strPath As String = String.Concat(Server.MapPath("~"), "\html\")
            Dim file As New System.IO.FileInfo(strPath & "LaundryIssueReceiptPrint.htm")
            Dim strr As StreamReader = file.OpenText()
            strScript = Server.HtmlDecode(strr.ReadToEnd())
            strr.Close()
            objGenFun.HospitalInformation(strScript, "")


            If IsNothing(Request("DoctrNo")) = False AndAlso Request("DoctrNo").Trim.Length > 0 Then
                Dim oLaundryBLL As New LaundryBLL
                Dim hdDtSet As New DataTable
                Dim dtDtSet As New DataTable


                Try

                    strScript = strScript.Replace("[Heading]", "Dress Making Requests to Tailor")

                    ' Both queries run before the date and time placeholders are replaced, so a
                    ' failing query leaves [CurDate] and [CurTime] as literal text. Val turns the
                    ' request number into a number the same way it does for DocNo.
                    hdDtSet = oLaundryBLL.GetHeaderSearchResult(Val(Request("DoctrNo")), "DressMakingRequestTailorHDR")
                    ' The detail query is given the header's name as well, with Date.MinValue for
                    ' both date arguments.
                    dtDtSet = oLaundryBLL.GetDtlsSearchResult(Val(Request("DoctrNo")), "DressMakingRequestTailorHDR", Date.MinValue, Date.MinValue)


                    strScript = strScript.Replace("[CurDate]", Format(Date.Now, "dd/MM/yyyy"))
                    strScript = strScript.Replace("[CurTime]", Format(Date.Now, "hh:mm:ss tt"))
                    ' Only the first header row is printed. The dd/MM/yyyy format is applied to
                    ' the raw DMRD_REFDATE value.
                    If hdDtSet.Rows.Count > 0 Then
                        StringBuilder.AppendLine(" <table cellpadding='0' cellspacing='0' class='TableData commonTable' style='width:100%;'><tr>")
                        StringBuilder.AppendLine("<td style='width:20%;'>Reference Date</td>")
                        StringBuilder.AppendLine("<td  style='width:20%;'>" & Format(hdDtSet.Rows(0)("DMRD_REFDATE"), "dd/MM/yyyy") & "</td>")
                        StringBuilder.AppendLine("<td  style='width:10%;'>Doc#</td>")
                        StringBuilder.AppendLine("<td>" & hdDtSet.Rows(0)("DMRN_SERIAL").ToString() & "</td></tr>")
                        StringBuilder.AppendLine("<tr><td>Tailor Name</td>")
                        StringBuilder.AppendLine("<td colspan='3'>" & hdDtSet.Rows(0)("TAILORNAME") & "</td></tr>")

                        ' DMRC_REMARKS gets the same DBNull-to-empty and encoding treatment as the
                        ' issue remarks, and the cell spans the remaining three columns.
                        StringBuilder.AppendLine("<tr><td>Remarks</td><td colspan='3'>" & HttpUtility.HtmlEncode(IIf(Not IsDBNull(hdDtSet.Rows(0)("DMRC_REMARKS")), hdDtSet.Rows(0)("DMRC_REMARKS"), "")) & "</td></tr></table>")
                        strScript = strScript.Replace("[Header]", StringBuilder.ToString())
                        StringBuilder.Clear()
                    End If
                Catch ex As Exception
                    Dim objGenFunc As New GenFunction
                    objGenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
                End Try
                Try
                    ' dtDtSet starts as an empty table. If the queries above threw before
                    ' assigning it, no item table is built, and [List] receives whatever the
                    ' header block left in the builder.
                    If dtDtSet.Rows.Count > 0 Then
                        StringBuilder.AppendLine(" <table cellpadding='10' cellspacing='0' class='TableData commonTable' style='width:100%;'><tr style='width:100%;'><th style='text-align: left;border-bottom: 1px solid #F0EBEB;'>")
                        StringBuilder.AppendLine("Sl#</th>")
                        StringBuilder.AppendLine("<th style='text-align: left;border-bottom: 1px solid #F0EBEB;'>Item Name</th>")
                        StringBuilder.AppendLine("<th style='text-align: left;border-bottom: 1px solid #F0EBEB;'>Row Material<br /> Qty (Meters)</th>")
                        StringBuilder.AppendLine("<th   style='text-align: right;border-bottom: 1px solid #F0EBEB;'>Required<br /> Quantity</th>")
                        StringBuilder.AppendLine("<th  style='text-align: right;border-bottom: 1px solid #F0EBEB;'>Tailoring<br /> Rate</th></tr>")


                        For Each r As DataRow In dtDtSet.Rows
                            StringBuilder.AppendLine("<tr style='width:100%;height:20px;'>")
                            ' SLNO comes from the detail rows; the loop does no numbering of its
                            ' own.
                            StringBuilder.AppendLine("<td  style='text-align: left;width:5%;padding:5px;'>" & r("SLNO") & "</td>")
                            StringBuilder.AppendLine("<td  style='text-align: left;padding:5px;'>" & r("ITEMNAME") & "</td>")
                            ' RowMaterialQty is printed under a heading that labels it in meters;
                            ' no conversion is done here.
                            StringBuilder.AppendLine("<td  style='text-align: left;width:10%;padding:5px;'>" & r("RowMaterialQty") & "</td>")
                            StringBuilder.AppendLine("<td  style='text-align: right;width:10%;padding:5px;'>" & r("REQUIREDQTY") & "</td>")
                            StringBuilder.AppendLine("<td  style='text-align: right;width:10%;padding:5px;'> " & r("TAILORINGRATE") & "</td>")
                            StringBuilder.AppendLine("</tr>")
                        Next

                        StringBuilder.AppendLine("</table>")
                    End If
                Catch ex As Exception
                    Dim objGenFunc As New GenFunction
                    objGenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
                End Try

            End If
            ' This is an empty string when the request number was blank, since nothing was written
            ' to the builder.
            strScript = strScript.Replace("[List]", StringBuilder.ToString())

            Me.PrintAreaDiv.InnerHtml = strScript
            StringBuilder.Clear()
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Renders a uniform issue or return document with a vendor. Unlike LoadOption, it uses its
    ''' arguments directly and passes the document number to the queries as a string, without Val.
    ''' TransType both filters and shapes the detail table: it must equal the first detail row's
    ''' TRANSTYPE, and R switches the quantity column to returned quantities.
    ''' </summary>
    Private Sub LoadUniformIssueRecieptVendors(ByVal UniformDoctrNo As String, ByVal TransType As String)
        Dim dt As New DataTable
        Dim strScript As String = ""

        Dim StringBuilder As New System.Text.StringBuilder
        Dim objGenFun As New GenFunction
        StringBuilder.Append("")


        Try
            spTitle.InnerText = "Uniform Issue Reciepts from Vendor"
            ' The script hides elements with the ui-dialog-titlebar class on the client page.
            objGenFun.RunScript(Me, "$('.ui-dialog-titlebar').hide();", True)
            Dim strPath As String = String.Concat(Server.MapPath("~"), "\html\")
            Dim file As New System.IO.FileInfo(strPath & "LaundryIssueReceiptPrint.htm")
            Dim strr As StreamReader = file.OpenText()
            strScript = Server.HtmlDecode(strr.ReadToEnd())
            strr.Close()
            objGenFun.HospitalInformation(strScript, "")


            ' An empty or blank number leaves every placeholder except [List] unreplaced, as in
            ' the other loaders.
            If IsNothing(UniformDoctrNo) = False AndAlso UniformDoctrNo.Trim.Length > 0 Then
                Dim oLaundryBLL As New LaundryBLL
                Dim hdDtSet As New DataTable
                Dim dtDtSet As New DataTable
                Dim orderdata As New DataTable

                Try


                    strScript = strScript.Replace("[Heading]", "Uniform Issue Reciepts from Vendor")

                    ' The header and detail queries take the same number and header name, and the
                    ' detail query also gets Date.MinValue for both dates.
                    hdDtSet = oLaundryBLL.GetHeaderSearchResult(UniformDoctrNo, "UniformIssueReturnVendorHDR")
                    dtDtSet = oLaundryBLL.GetDtlsSearchResult(UniformDoctrNo, "UniformIssueReturnVendorHDR", Date.MinValue, Date.MinValue)



                    strScript = strScript.Replace("[CurDate]", Format(Date.Now, "dd/MM/yyyy"))
                    strScript = strScript.Replace("[CurTime]", Format(Date.Now, "hh:mm:ss tt"))
                    ' Only the first header row is printed.
                    If hdDtSet.Rows.Count > 0 Then
                        StringBuilder.AppendLine(" <table class='TableData commonTable' style='width:100%;'><tr>")
                        StringBuilder.AppendLine("<td>Reference Date</td>")
                        StringBuilder.AppendLine("<td>" & Format(hdDtSet.Rows(0)("UIRVD_REFDATE"), "dd/MM/yyyy") & "</td>")
                        StringBuilder.AppendLine("<td>Doc#</td>")
                        StringBuilder.AppendLine("<td>" & hdDtSet.Rows(0)("UIRVN_SERIAL").ToString() & "</td></tr>")
                        StringBuilder.AppendLine("<tr><td>Vendor Name</td>")
                        StringBuilder.AppendLine("<td colspan='2'>" & hdDtSet.Rows(0)("VENDORNAME") & "</td></tr>")

                        StringBuilder.AppendLine("<tr><td>Remarks</td><td>" & HttpUtility.HtmlEncode(IIf(Not IsDBNull(hdDtSet.Rows(0)("UIRVC_REMARKS")), hdDtSet.Rows(0)("UIRVC_REMARKS"), "")) & "</td></tr></table>")
                        strScript = strScript.Replace("[Header]", StringBuilder.ToString())
                        StringBuilder.Clear()
                    End If
                Catch ex As Exception
                    Dim objGenFunc As New GenFunction
                    objGenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
                End Try
                Try

                    ' Only the first detail row's TRANSTYPE is compared. With TransType R and a
                    ' first row of I, no detail table is written at all, even though the header
                    ' printed.
                    If dtDtSet.Rows.Count > 0 AndAlso dtDtSet.Rows(0)("TRANSTYPE").ToString = TransType Then
                        StringBuilder.AppendLine(" <table class='TableData commonTable' style='width:100%;'><tr><th style='text-align: left;'>")
                        StringBuilder.AppendLine("Sl#</th>")
                        StringBuilder.AppendLine("<th style='text-align: left;'>Item Name</th>")
                        If TransType = "R" Then
                            StringBuilder.AppendLine("<th   style='text-align: right;'>Returned Quantity</th>")
                        Else
                            StringBuilder.AppendLine("<th   style='text-align: right;'>Issued Quantity</th>")
                        End If

                        StringBuilder.AppendLine("<th   style='text-align: right;'>Wash Rate</th>")
                        StringBuilder.AppendLine("<th   style='text-align: right;'>Ironing Rate</th>")
                        StringBuilder.AppendLine("<th   style='text-align: right;'>Wash Amount</th>")
                        StringBuilder.AppendLine("<th   style='text-align: right;'>Iron Amount</th>")
                        StringBuilder.AppendLine("<th  style='text-align: right;'>Total Amount</th></tr>")

                        For Each r As DataRow In dtDtSet.Rows
                            StringBuilder.AppendLine("<tr>")
                            StringBuilder.AppendLine("<td  style='text-align: left; font-weight: normal;'>" & r("SLno") & "</td>")
                            StringBuilder.AppendLine("<td  style='text-align: left;font-weight: normal;'>" & r("ItemName") & "</td>")
                            If TransType = "R" Then
                                StringBuilder.AppendLine("<td  style='text-align: right;font-weight: normal;'>" & r("ReturnedQty") & "</td>")
                            Else
                                StringBuilder.AppendLine("<td  style='text-align: right;font-weight: normal;'> " & r("IssuedQty") & "</td>")
                            End If


                            ' Rates and amounts are printed as the query returns them. Nothing is
                            ' computed here, so Total Amount shows whatever Totalmount holds, not
                            ' a sum of the two amount columns.
                            StringBuilder.AppendLine("<td  style='text-align: right;font-weight: normal;'>" & r("WashRate") & "</td>")
                            StringBuilder.AppendLine("<td  style='text-align: right;font-weight: normal;'>" & r("IroningRate") & "</td>")

                            StringBuilder.AppendLine("<td  style='text-align: right;font-weight: normal;'>" & r("WashAmount") & "</td>")
                            StringBuilder.AppendLine("<td  style='text-align: right;font-weight: normal;'> " & r("IronAmount") & "</td>")

                            StringBuilder.AppendLine("<td  style='text-align: right;font-weight: normal;'> " & r("Totalmount") & "</td>")
                            StringBuilder.AppendLine("</tr>")

                        Next

                        StringBuilder.AppendLine("</table>")

                    End If

                Catch ex As Exception
                    Dim objGenFunc As New GenFunction
                    objGenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
                End Try

            End If
            ' As in the other loaders, this replacement and the InnerHtml assignment run whether
            ' or not the document was found.
            strScript = strScript.Replace("[List]", StringBuilder.ToString())

            Me.PrintAreaDiv.InnerHtml = strScript
            StringBuilder.Clear()
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Renders the laundry stock register from a different template, Laundry\html\Print.htm. The
    ''' outlet value picks the stock source. D, N, T or O print that outlet type's stock for nscode
    ''' into [Header] and leave [List] empty. Any other value, including none, prints the main store
    ''' into [Header], then all four outlet types one after another into [List]. The outlet tables
    ''' group rows by description under subheadings and number them with SlNo.
    ''' </summary>
    Private Sub LoadStockDetails()
        Dim oLaundryBLL As New LaundryBLL
        Dim dt As New DataTable
        Dim DataToLoad As New DataTable
        Dim strScript As String = ""

        Dim Reference As String = ""
        Dim NsCode As String = ""

        Dim StringBuilder As New System.Text.StringBuilder
        Dim objGenFun As New GenFunction
        StringBuilder.Append("")

        Try
            spTitle.InnerText = "Laundry Stock Register"
            Dim strPath As String = String.Concat(Server.MapPath("~"), "\Laundry\html\")
            Dim file As New System.IO.FileInfo(strPath & "Print.htm")
            Dim strr As StreamReader = file.OpenText()
            strScript = Server.HtmlDecode(strr.ReadToEnd())
            strr.Close()
            objGenFun.HospitalInformation(strScript, "")


            Try

                strScript = strScript.Replace("[Heading]", "Laundry Stock Register")

                strScript = strScript.Replace("[CurDate]", Format(Date.Now, "dd/MM/yyyy"))
                strScript = strScript.Replace("[CurTime]", Format(Date.Now, "hh:mm:ss tt"))

                ' outlet and nscode are optional. A missing outlet is Nothing, which matches none
                ' of the letters and selects the main-store branch.
                Reference = Request("outlet")
                NsCode = Request("nscode")
                If Reference = "D" Then
                    Dim SlNo As Integer = 0
                    Dim i As Integer = 0

                    ' The department query is filtered by nscode. The main-store branch below
                    ' calls the same queries with an empty code.
                    DataToLoad = oLaundryBLL.GetLaundryDepartmentStock(NsCode)
                    StringBuilder.AppendLine("    <table width='100%' border='0' cellspacing='1' cellpadding='5' class='RulledTable'   id='tblList' >")
                    StringBuilder.AppendLine("    <thead>")
                    StringBuilder.AppendLine("<tr>")

                    StringBuilder.AppendLine("<td  colspan='4' style='text-align:left'> <span class='MainHead' >DEPARTMENT STOCK</span></td>")
                    StringBuilder.AppendLine("</tr>")

                    StringBuilder.AppendLine("     </thead>")
                    StringBuilder.AppendLine("     <tbody >")
                    ' ToTable(True, "DPC_DESC") yields each department description once, in order
                    ' of first appearance. Each one becomes a subheading followed by its items.
                    Dim ds As New DataView(DataToLoad)
                    Dim newDT As DataTable = ds.ToTable(True, "DPC_DESC")
                    For Each item As DataRow In newDT.Rows
                        ' Single quotes are doubled, so a description such as Men's Ward becomes
                        ' the expression literal 'Men''s Ward' and the filter still parses.
                        Dim dataRows() As DataRow = DataToLoad.Select("DPC_DESC = '" & item("DPC_DESC").ToString().Replace("'", "''") & "'")
                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td  class='TAL' colspan='4'> <span class='subHead'>" & item("DPC_DESC") & "</span></td>")
                        StringBuilder.AppendLine("</tr>")
                        For Each dr As DataRow In dataRows
                            ' SlNo is not reset per group, so numbering runs through the whole
                            ' table. If the first group has three items numbered 1 to 3, the next
                            ' group starts at 4.
                            SlNo = SlNo + 1
                            StringBuilder.AppendLine("<tr>")

                            StringBuilder.AppendLine("<td style='width:10%;text-align:left'>" & SlNo & "</td>")
                            StringBuilder.AppendLine("<td style='width:50%;text-align:left'>" & dr("ITEMNAME") & "</td>")
                            ' ITEM_TYPE 1 prints as Uniform; every other value prints as Others.
                            If dr("ITEM_TYPE") = "1" Then
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Uniform</td>")
                            Else
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Others</td>")
                            End If

                            ' Convert.ToInt32 rounds a fractional stock to the nearest integer,
                            ' with ties going to even, so 2.5 prints as 2 and 3.5 as 4. A DBNull
                            ' stock throws. The inner Catch then leaves this half-built table in
                            ' the builder, and it is written into [List] instead of [Header].
                            StringBuilder.AppendLine("<td style='width:20%;text-align:right'>" & Convert.ToInt32(dr("LLN_STOCK")) & "</td>")
                            StringBuilder.AppendLine("</tr>")


                        Next

                    Next

                    ' SlNo doubles as a row count. Zero means no items in any group, so a single
                    ' placeholder row keeps the table from being empty.
                    If SlNo = 0 Then

                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td colspan='4' style='text-align:center'>No Details !</td>")
                        StringBuilder.AppendLine("</tr>")
                    End If

                    StringBuilder.AppendLine("  </tbody></table>")

                    ' Single-outlet output goes into [Header]. The builder is then empty, so
                    ' [List] is replaced with nothing.
                    strScript = strScript.Replace("[Header]", StringBuilder.ToString())
                    StringBuilder.Clear()


                ElseIf Reference = "N" Then
                    Dim SlNo As Integer = 0
                    Dim i As Integer = 0

                    DataToLoad = oLaundryBLL.GetLaundryNursingStationStock(NsCode)
                    StringBuilder.AppendLine("    <table width='100%' border='0' cellspacing='1' cellpadding='5' class='RulledTable'   id='tblList' >")
                    StringBuilder.AppendLine("    <thead>")
                    StringBuilder.AppendLine("<tr>")

                    StringBuilder.AppendLine("<td  colspan='4' style='text-align:left'> <span class='MainHead' >NURSING STATION STOCK</span></td>")
                    StringBuilder.AppendLine("</tr>")

                    StringBuilder.AppendLine("     </thead>")
                    StringBuilder.AppendLine("     <tbody >")
                    Dim ds As New DataView(DataToLoad)
                    ' Nursing station stock is grouped by OUC_DESC instead of DPC_DESC; otherwise
                    ' the layout matches the department branch.
                    Dim newDT As DataTable = ds.ToTable(True, "OUC_DESC")
                    For Each item As DataRow In newDT.Rows
                        Dim dataRows() As DataRow = DataToLoad.Select("OUC_DESC = '" & item("OUC_DESC").ToString().Replace("'", "''") & "'")
                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td  class='TAL' colspan='4'> <span class='subHead'>" & item("OUC_DESC") & "</span></td>")
                        StringBuilder.AppendLine("</tr>")
                        For Each dr As DataRow In dataRows
                            SlNo = SlNo + 1
                            StringBuilder.AppendLine("<tr>")

                            StringBuilder.AppendLine("<td style='width:10%;text-align:left'>" & SlNo & "</td>")
                            StringBuilder.AppendLine("<td style='width:50%;text-align:left'>" & dr("ITEMNAME") & "</td>")
                            If dr("ITEM_TYPE") = "1" Then
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Uniform</td>")
                            Else
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Others</td>")
                            End If

                            StringBuilder.AppendLine("<td style='width:20%;text-align:right'>" & Convert.ToInt32(dr("LLN_STOCK")) & "</td>")
                            StringBuilder.AppendLine("</tr>")


                        Next

                    Next


                    If SlNo = 0 Then

                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td colspan='4' style='text-align:center'>No Details !</td>")
                        StringBuilder.AppendLine("</tr>")
                    End If

                    StringBuilder.AppendLine("  </tbody></table>")

                    strScript = strScript.Replace("[Header]", StringBuilder.ToString())
                    StringBuilder.Clear()

                ElseIf Reference = "T" Then
                    Dim SlNo As Integer = 0
                    Dim i As Integer = 0

                    ' Theatre stock is grouped by OUC_DESC as well. Its empty-table notice is
                    ' left-aligned, where the other branches centre it.
                    DataToLoad = oLaundryBLL.GetLaundryTheatreStock(NsCode)
                    StringBuilder.AppendLine("    <table width='100%' border='0' cellspacing='1' cellpadding='5' class='RulledTable'   id='tblList' >")
                    StringBuilder.AppendLine("    <thead>")
                    StringBuilder.AppendLine("<tr>")

                    StringBuilder.AppendLine("<td  colspan='4' style='text-align:left'> <span class='MainHead' >THEATRE STOCK</span></td>")
                    StringBuilder.AppendLine("</tr>")

                    StringBuilder.AppendLine("     </thead>")
                    StringBuilder.AppendLine("     <tbody >")
                    Dim ds As New DataView(DataToLoad)
                    Dim newDT As DataTable = ds.ToTable(True, "OUC_DESC")
                    For Each item As DataRow In newDT.Rows
                        Dim dataRows() As DataRow = DataToLoad.Select("OUC_DESC = '" & item("OUC_DESC").ToString().Replace("'", "''") & "'")
                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td  class='TAL' colspan='4'> <span class='subHead'>" & item("OUC_DESC") & "</span></td>")
                        StringBuilder.AppendLine("</tr>")
                        For Each dr As DataRow In dataRows
                            SlNo = SlNo + 1
                            StringBuilder.AppendLine("<tr>")

                            StringBuilder.AppendLine("<td style='width:10%;text-align:left'>" & SlNo & "</td>")
                            StringBuilder.AppendLine("<td style='width:50%;text-align:left'>" & dr("ITEMNAME") & "</td>")
                            If dr("ITEM_TYPE") = "1" Then
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Uniform</td>")
                            Else
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Others</td>")
                            End If

                            StringBuilder.AppendLine("<td style='width:20%;text-align:right'>" & Convert.ToInt32(dr("LLN_STOCK")) & "</td>")
                            StringBuilder.AppendLine("</tr>")


                        Next

                    Next

                    If SlNo = 0 Then

                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td colspan='4' style='text-align:left'>No Details !</td>")
                        StringBuilder.AppendLine("</tr>")
                    End If

                    StringBuilder.AppendLine("  </tbody></table>")

                    strScript = strScript.Replace("[Header]", StringBuilder.ToString())
                    StringBuilder.Clear()

                ElseIf Reference = "O" Then
                    Dim SlNo As Integer = 0
                    Dim i As Integer = 0

                    ' Stock for other outlets, grouped by OUC_DESC in the same way.
                    DataToLoad = oLaundryBLL.GetLaundryOthersStock(NsCode)
                    StringBuilder.AppendLine("    <table width='100%' border='0' cellspacing='1' cellpadding='5' class='RulledTable'   id='tblList' >")
                    StringBuilder.AppendLine("    <thead>")
                    StringBuilder.AppendLine("<tr>")

                    StringBuilder.AppendLine("<td  colspan='4' style='text-align:left'> <span class='MainHead' >OTHERS</span></td>")
                    StringBuilder.AppendLine("</tr>")

                    StringBuilder.AppendLine("     </thead>")
                    StringBuilder.AppendLine("     <tbody >")
                    Dim ds As New DataView(DataToLoad)
                    Dim newDT As DataTable = ds.ToTable(True, "OUC_DESC")
                    For Each item As DataRow In newDT.Rows
                        Dim dataRows() As DataRow = DataToLoad.Select("OUC_DESC = '" & item("OUC_DESC").ToString().Replace("'", "''") & "'")
                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td  class='TAL' colspan='4'> <span class='subHead'>" & item("OUC_DESC") & "</span></td>")
                        StringBuilder.AppendLine("</tr>")
                        For Each dr As DataRow In dataRows
                            SlNo = SlNo + 1
                            StringBuilder.AppendLine("<tr>")

                            StringBuilder.AppendLine("<td style='width:10%;text-align:left'>" & SlNo & "</td>")
                            StringBuilder.AppendLine("<td style='width:50%;text-align:left'>" & dr("ITEMNAME") & "</td>")
                            If dr("ITEM_TYPE") = "1" Then
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Uniform</td>")
                            Else
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Others</td>")
                            End If

                            StringBuilder.AppendLine("<td style='width:20%;text-align:right'>" & Convert.ToInt32(dr("LLN_STOCK")) & "</td>")
                            StringBuilder.AppendLine("</tr>")


                        Next

                    Next

                    If SlNo = 0 Then

                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td colspan='4' style='text-align:center'>No Details !</td>")
                        StringBuilder.AppendLine("</tr>")
                    End If

                    StringBuilder.AppendLine("  </tbody></table>")

                    strScript = strScript.Replace("[Header]", StringBuilder.ToString())
                    StringBuilder.Clear()

                Else
                    ' The main-store table is the only one with a column header row, and the only
                    ' one that checks for a Nothing result before reading rows. Its numbering is a
                    ' plain sequence without groups.
                    DataToLoad = oLaundryBLL.GetLaundryMainStock()
                    StringBuilder.AppendLine("    <table width='100%' border='0' cellspacing='1' cellpadding='5' class='RulledTable'   id='tblList' >")
                    StringBuilder.AppendLine("    <thead>")
                    StringBuilder.AppendLine("<tr>")
                    StringBuilder.AppendLine("<td  colspan='4' style='text-align:left'> <span class='MainHead'> LINEN & LAUNDRY MAIN STORE</span></td>")
                    StringBuilder.AppendLine("</tr>")
                    StringBuilder.AppendLine("    <tr role='row' >")
                    StringBuilder.AppendLine("    <th style='width:10%;text-align:left'> Sl# </th>")
                    StringBuilder.AppendLine("    <th style='width:50%;text-align:left'> Item Name </th>")
                    StringBuilder.AppendLine("    <th style='width:20%;text-align:left'> Type </th>")
                    StringBuilder.AppendLine("    <th style='width:20%;text-align:right'>  Qty</th>")
                    StringBuilder.AppendLine("   </tr>")
                    StringBuilder.AppendLine("     </thead>")
                    StringBuilder.AppendLine("     <tbody >")
                    Dim SlNo As Integer = 0
                    Dim i As Integer = 0
                    If Not IsNothing(DataToLoad) Then
                        For i = 0 To DataToLoad.Rows.Count - 1

                            SlNo = SlNo + 1
                            StringBuilder.AppendLine("<tr>")

                            StringBuilder.AppendLine("<td style='width:10%;text-align:left'>" & SlNo & "</td>")
                            StringBuilder.AppendLine("<td style='width:50%;text-align:left'>" & DataToLoad.Rows(i)("ITEMNAME") & "</td>")
                            If DataToLoad.Rows(i)("ITEM_TYPE") = "1" Then
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Uniform</td>")
                            Else
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Others</td>")
                            End If

                            StringBuilder.AppendLine("<td style='width:20%;text-align:right'>" & Convert.ToInt32(DataToLoad.Rows(i)("LLN_STOCK")) & "</td>")
                            StringBuilder.AppendLine("</tr>")

                        Next i


                    End If
                    If SlNo = 0 Then

                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td colspan='4' style='text-align:center'>No Details !</td>")
                        StringBuilder.AppendLine("</tr>")
                    End If

                    StringBuilder.AppendLine("  </tbody></table>")

                    ' The main store fills [Header]. After the builder is cleared, the four outlet
                    ' tables below accumulate in it and together fill [List].
                    strScript = strScript.Replace("[Header]", StringBuilder.ToString())
                    StringBuilder.Clear()
                    ' SlNo is reset before each following table, so each table restarts its
                    ' numbering at 1 and its own no-details check counts only its own rows.
                    SlNo = 0
                    i = 0
                    ' Here the outlet stock queries are called with an empty code instead of
                    ' nscode.
                    DataToLoad = oLaundryBLL.GetLaundryDepartmentStock("")
                    StringBuilder.AppendLine("    <table width='100%' border='0' cellspacing='1' cellpadding='5' class='RulledTable'   id='tblList' >")
                    StringBuilder.AppendLine("    <thead>")
                    StringBuilder.AppendLine("<tr>")

                    StringBuilder.AppendLine("<td  colspan='4' style='text-align:left'> <span class='MainHead' >DEPARTMENT STOCK</span></td>")
                    StringBuilder.AppendLine("</tr>")

                    StringBuilder.AppendLine("     </thead>")
                    StringBuilder.AppendLine("     <tbody >")
                    ' ds and newDT are declared here and reassigned for the nursing, theatre and
                    ' others tables below.
                    Dim ds As New DataView(DataToLoad)
                    Dim newDT As DataTable = ds.ToTable(True, "DPC_DESC")
                    For Each item As DataRow In newDT.Rows
                        Dim dataRows() As DataRow = DataToLoad.Select("DPC_DESC = '" & item("DPC_DESC").ToString().Replace("'", "''") & "'")
                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td  class='TAL' colspan='4'> <span class='subHead'>" & item("DPC_DESC") & "</span></td>")
                        StringBuilder.AppendLine("</tr>")
                        For Each dr As DataRow In dataRows
                            SlNo = SlNo + 1
                            StringBuilder.AppendLine("<tr>")

                            StringBuilder.AppendLine("<td style='width:10%;text-align:left'>" & SlNo & "</td>")
                            StringBuilder.AppendLine("<td style='width:50%;text-align:left'>" & dr("ITEMNAME") & "</td>")
                            If dr("ITEM_TYPE") = "1" Then
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Uniform</td>")
                            Else
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Others</td>")
                            End If

                            StringBuilder.AppendLine("<td style='width:20%;text-align:right'>" & Convert.ToInt32(dr("LLN_STOCK")) & "</td>")
                            StringBuilder.AppendLine("</tr>")


                        Next

                    Next

                    If SlNo = 0 Then

                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td colspan='4' style='text-align:center'>No Details !</td>")
                        StringBuilder.AppendLine("</tr>")
                    End If

                    StringBuilder.AppendLine("  </tbody></table>")

                    SlNo = 0
                    i = 0
                    DataToLoad = oLaundryBLL.GetLaundryNursingStationStock("")
                    StringBuilder.AppendLine("    <table width='100%' border='0' cellspacing='1' cellpadding='5' class='RulledTable'   id='tblList' >")
                    StringBuilder.AppendLine("    <thead>")
                    StringBuilder.AppendLine("<tr>")

                    StringBuilder.AppendLine("<td  colspan='4' style='text-align:left'> <span class='MainHead' >NURSING STATION STOCK</span></td>")
                    StringBuilder.AppendLine("</tr>")

                    StringBuilder.AppendLine("     </thead>")
                    StringBuilder.AppendLine("     <tbody >")
                    ' The nursing station rows are regrouped by OUC_DESC with a fresh view of the
                    ' new result.
                    ds = New DataView(DataToLoad)
                    newDT = ds.ToTable(True, "OUC_DESC")
                    For Each item As DataRow In newDT.Rows
                        Dim dataRows() As DataRow = DataToLoad.Select("OUC_DESC = '" & item("OUC_DESC").ToString().Replace("'", "''") & "'")
                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td  class='TAL' colspan='4'> <span class='subHead'>" & item("OUC_DESC") & "</span></td>")
                        StringBuilder.AppendLine("</tr>")
                        For Each dr As DataRow In dataRows
                            SlNo = SlNo + 1
                            StringBuilder.AppendLine("<tr>")

                            StringBuilder.AppendLine("<td style='width:10%;text-align:left'>" & SlNo & "</td>")
                            StringBuilder.AppendLine("<td style='width:50%;text-align:left'>" & dr("ITEMNAME") & "</td>")
                            If dr("ITEM_TYPE") = "1" Then
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Uniform</td>")
                            Else
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Others</td>")
                            End If

                            StringBuilder.AppendLine("<td style='width:20%;text-align:right'>" & Convert.ToInt32(dr("LLN_STOCK")) & "</td>")
                            StringBuilder.AppendLine("</tr>")


                        Next

                    Next

                    If SlNo = 0 Then

                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td colspan='4' style='text-align:center'>No Details !</td>")
                        StringBuilder.AppendLine("</tr>")
                    End If

                    StringBuilder.AppendLine("  </tbody></table>")

                    SlNo = 0
                    i = 0
                    DataToLoad = oLaundryBLL.GetLaundryTheatreStock("")
                    StringBuilder.AppendLine("    <table width='100%' border='0' cellspacing='1' cellpadding='5' class='RulledTable'   id='tblList' >")
                    StringBuilder.AppendLine("    <thead>")
                    StringBuilder.AppendLine("<tr>")

                    StringBuilder.AppendLine("<td  colspan='4' style='text-align:left'> <span class='MainHead' >THEATRE STOCK</span></td>")
                    StringBuilder.AppendLine("</tr>")

                    StringBuilder.AppendLine("     </thead>")
                    StringBuilder.AppendLine("     <tbody >")
                    ds = New DataView(DataToLoad)
                    newDT = ds.ToTable(True, "OUC_DESC")
                    For Each item As DataRow In newDT.Rows
                        Dim dataRows() As DataRow = DataToLoad.Select("OUC_DESC = '" & item("OUC_DESC").ToString().Replace("'", "''") & "'")
                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td  class='TAL' colspan='4'> <span class='subHead'>" & item("OUC_DESC") & "</span></td>")
                        StringBuilder.AppendLine("</tr>")
                        For Each dr As DataRow In dataRows
                            SlNo = SlNo + 1
                            StringBuilder.AppendLine("<tr>")

                            StringBuilder.AppendLine("<td style='width:10%;text-align:left'>" & SlNo & "</td>")
                            StringBuilder.AppendLine("<td style='width:50%;text-align:left'>" & dr("ITEMNAME") & "</td>")
                            If dr("ITEM_TYPE") = "1" Then
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Uniform</td>")
                            Else
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Others</td>")
                            End If

                            StringBuilder.AppendLine("<td style='width:20%;text-align:right'>" & Convert.ToInt32(dr("LLN_STOCK")) & "</td>")
                            StringBuilder.AppendLine("</tr>")


                        Next

                    Next

                    If SlNo = 0 Then

                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td colspan='4' style='text-align:left'>No Details !</td>")
                        StringBuilder.AppendLine("</tr>")
                    End If

                    StringBuilder.AppendLine("  </tbody></table>")

                    SlNo = 0
                    i = 0

                    DataToLoad = oLaundryBLL.GetLaundryOthersStock("")
                    StringBuilder.AppendLine("    <table width='100%' border='0' cellspacing='1' cellpadding='5' class='RulledTable'   id='tblList' >")
                    StringBuilder.AppendLine("    <thead>")
                    StringBuilder.AppendLine("<tr>")

                    StringBuilder.AppendLine("<td  colspan='4' style='text-align:left'> <span class='MainHead' >OTHERS</span></td>")
                    StringBuilder.AppendLine("</tr>")

                    StringBuilder.AppendLine("     </thead>")
                    StringBuilder.AppendLine("     <tbody >")
                    ds = New DataView(DataToLoad)
                    newDT = ds.ToTable(True, "OUC_DESC")
                    For Each item As DataRow In newDT.Rows
                        Dim dataRows() As DataRow = DataToLoad.Select("OUC_DESC = '" & item("OUC_DESC").ToString().Replace("'", "''") & "'")
                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td  class='TAL' colspan='4'> <span class='subHead'>" & item("OUC_DESC") & "</span></td>")
                        StringBuilder.AppendLine("</tr>")
                        For Each dr As DataRow In dataRows
                            SlNo = SlNo + 1
                            StringBuilder.AppendLine("<tr>")

                            StringBuilder.AppendLine("<td style='width:10%;text-align:left'>" & SlNo & "</td>")
                            StringBuilder.AppendLine("<td style='width:50%;text-align:left'>" & dr("ITEMNAME") & "</td>")
                            If dr("ITEM_TYPE") = "1" Then
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Uniform</td>")
                            Else
                                StringBuilder.AppendLine("<td style='width:20%;text-align:left'>Others</td>")
                            End If

                            StringBuilder.AppendLine("<td style='width:20%;text-align:right'>" & Convert.ToInt32(dr("LLN_STOCK")) & "</td>")
                            StringBuilder.AppendLine("</tr>")


                        Next

                    Next

                    If SlNo = 0 Then

                        StringBuilder.AppendLine("<tr>")
                        StringBuilder.AppendLine("<td colspan='4' style='text-align:center'>No Details !</td>")
                        StringBuilder.AppendLine("</tr>")
                    End If

                    StringBuilder.AppendLine("  </tbody></table>")
                End If

            Catch ex As Exception
                ' A failure anywhere in the branch is logged here and the outer steps still run.
                ' The page then shows the template with whatever placeholders were already
                ' replaced, plus any partial builder text in [List].
                objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            End Try
            ' In the single-outlet branches the builder was cleared after [Header], so this writes
            ' an empty string. In the main-store branch it writes the four outlet tables.
            strScript = strScript.Replace("[List]", StringBuilder.ToString())
            Me.PrintAreaDiv.InnerHtml = strScript
            StringBuilder.Clear()
        Catch ex As Exception
            ' The outer Catch covers template loading and the final assignments. A missing
            ' Print.htm ends up here, with the print area unchanged.
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub

End Class
