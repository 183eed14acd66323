Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

' Runs against the site that start.sh serves, with the data of tests/data.sql (test.sh loads both).
Public Class LaundryPrintTests

    ''' <summary>
    ''' Every test needs the site running at this address.
    ''' </summary>
    Private Const Site As String = "http://127.0.0.1:8080/"

    Private Shared Function SignInForm(ByVal HoCode As String) As FormUrlEncodedContent
        ' The sign-in body is form-encoded and carries only HoCode.
        Return New FormUrlEncodedContent({New KeyValuePair(Of String, String)("HoCode", HoCode)})
    End Function

    ' Signs in through the stand-in as hospital HoCode, opens the page with Query and returns its text, tags left out.
    Private Shared Function Print(ByVal Query As String, Optional ByVal HoCode As String = "H1") As String
        ' Each call builds its own client, so sessions never carry across calls. The client's
        ' cookie handling keeps the session from the sign-in post for the GET that follows.
        Using Client As New HttpClient()
            Client.PostAsync(Site & "SignIn.aspx", SignInForm(HoCode)).Result.EnsureSuccessStatusCode()
            Dim Html As String = Client.GetStringAsync(Site & "LaundryPrint.aspx?" & Query).Result
            ' Every tag not starting with "<!" becomes a space, then whitespace runs collapse.
            ' Entities stay encoded, which is why the expected texts contain "&amp;", and script
            ' text survives for the ShowError check.
            Return Regex.Replace(Regex.Replace(Html, "<[^!][^>]*>", " "), "\s+", " ")
        End Using
    End Function

    <Fact>
    Public Sub WithoutSignInTheDocumentOpensAfterTheSignInPage()
        Using Client As New HttpClient()
            Dim Response As HttpResponseMessage = Client.GetAsync(Site & "LaundryPrint.aspx?DocNo=1").Result
            ' The client follows the redirect, so the request URI now names the sign-in page.
            ' Posting to that exact URI keeps ReturnUrl, and sign-in then returns to the document.
            Assert.Equal("/SignIn.aspx", Response.RequestMessage.RequestUri.AbsolutePath)
            Dim Html As String = Client.PostAsync(Response.RequestMessage.RequestUri, SignInForm("H1")).Result.Content.ReadAsStringAsync().Result
            Assert.Contains("Ward Alpha", Html)
        End Using
    End Sub

    <Fact>
    Public Sub IssueReturnDocumentOfTheHospital()
        Dim Text As String = Print("DocNo=1")
        Assert.Contains("City Hospital 1 Main Road", Text)
        Assert.Contains("Reference Date 01/12/2026 Doc# 1 Nursing station Ward Alpha Trans Type Issue Remarks Morning &amp; night round", Text)
        Assert.Contains("1 Bed Sheet 5 Washed &amp; ironed 2 Nurse Gown 2 Total Qty : 7", Text)
        Dim OtherHospitals As String = Print("DocNo=2")
        ' Document 2 belongs to H2, so H1 gets no item table.
        Assert.DoesNotContain("Item Name", OtherHospitals)
        Assert.Contains("Hill Hospital", Print("DocNo=2", "H2"))
    End Sub

    <Fact>
    Public Sub VendorRegister()
        ' Both dates are given as day/month/year.
        Dim Text As String = Print("Date1=01/12/2026&Date2=05/12/2026&VCode=V1&VName=Clean%20Co")
        Assert.Contains("Vendor : Clean Co Stock as on : 01/Dec/2026", Text)
        Assert.Contains("Balance 1 Nurse Gown 2 0 2 01/12/2026", Text)
        Assert.Contains("02/12/2026 sl# Item Issued Qty Received Qty Balance 1 Nurse Gown 4 0 4 2 Bed Sheet 3 0 3 03/12/2026", Text)
        ' No block is expected for 04/12/2026.
        Assert.DoesNotContain("04/12/2026", Text)
        Assert.Contains("No Previous Stock Found", Print("Date1=01/12/2026&Date2=05/12/2026&VCode=V2&VName=Idle"))
    End Sub

    <Fact>
    Public Sub VendorRegisterBalanceRunsOnThroughZero()
        Dim Text As String = Print("Date1=01/12/2026&Date2=05/12/2026&VCode=V1&VName=Clean%20Co")
        ' The balance runs across the days: an opening 2 minus 2 received gives 0, the 4 issued on
        ' 02/12 raise it to 4, and 1 received on 03/12 leaves 3.
        Assert.Contains("01/12/2026 sl# Item Issued Qty Received Qty Balance 1 Nurse Gown 0 2 0", Text)
        Assert.Contains("03/12/2026 sl# Item Issued Qty Received Qty Balance 1 Nurse Gown 0 1 3", Text)
    End Sub

    <Fact>
    Public Sub VendorRegisterRejectsADateNotInDayMonthYear()
        ' The ISO-style From Date fails the day/month/year parse, so only the error script and no
        ' rows are expected.
        Dim Text As String = Print("Date1=2026-12-01&Date2=05/12/2026&VCode=V1&VName=Clean%20Co")
        Assert.Contains("ShowError('Error','Error On From Date ')", Text)
        Assert.DoesNotContain("Nurse Gown", Text)
    End Sub

    <Fact>
    Public Sub DressMakingRequest()
        Dim Text As String = Print("DoctrNo=1")
        Assert.Contains("Reference Date 05/12/2026 Doc# 1 Tailor Name Stitch Well Remarks Urgent &amp; short", Text)
        Assert.Contains("1 Nurse Gown 2.50 3 45.00", Text)
        Assert.DoesNotContain("Item Name", Print("DoctrNo=99"))
    End Sub

    <Fact>
    Public Sub UniformIssueReturnWithAVendor()
        Dim Text As String = Print("UniformDoctrNo=3&TransType=I")
        Assert.Contains("Reference Date 02/12/2026 Doc# 3 Vendor Name Clean Co Remarks Weekly wash &amp; iron", Text)
        Assert.Contains("Issued Quantity Wash Rate Ironing Rate Wash Amount Iron Amount Total Amount 1 Nurse Gown 4 1.50 0.50 6.00 2.00 8.00 2 Bed Sheet 3 2.00 1.00 6.00 3.00 9.00", Text)
        Assert.Contains("Returned Quantity Wash Rate Ironing Rate Wash Amount Iron Amount Total Amount 1 Nurse Gown 1 1.50 0.50 1.50 0.50 2.00", Print("UniformDoctrNo=4&TransType=R"))
        ' Document 3 is an issue, so asking for it as a return shows the header without item rows.
        Dim IssueAskedAsReturn As String = Print("UniformDoctrNo=3&TransType=R")
        Assert.Contains("Doc# 3", IssueAskedAsReturn)
        Assert.DoesNotContain("Item Name", IssueAskedAsReturn)
    End Sub

    <Fact>
    Public Sub StockRegister()
        ' An empty nscode lists every outlet of the requested kind.
        Assert.Contains("DEPARTMENT STOCK Cardiology 1 Bed Sheet Others 4 Radiology 2 Nurse Gown Uniform 3", Print("ReqType=LaundryStockRegister&outlet=D&nscode="))
        Assert.Contains("NURSING STATION STOCK Ward Alpha 1 Bed Sheet Others 5", Print("ReqType=LaundryStockRegister&outlet=N&nscode="))
        ' Without outlet, every section appears in order: main store, departments, nursing
        ' stations, theatres and others.
        Assert.Contains("LINEN & LAUNDRY MAIN STORE Sl# Item Name Type Qty 1 Bed Sheet Others 25 2 Nurse Gown Uniform 10 DEPARTMENT STOCK Cardiology" &
                        " 1 Bed Sheet Others 4 Radiology 2 Nurse Gown Uniform 3 NURSING STATION STOCK Ward Alpha 1 Bed Sheet Others 5" &
                        " THEATRE STOCK Theatre One 1 Doctor Coat Uniform 6 OTHERS Staff Canteen 1 Bed Sheet Others 7", Print("ReqType=LaundryStockRegister"))
    End Sub

    <Fact>
    Public Sub StockRegisterCodeNarrowsToThatOutlet()
        Dim Text As String = Print("ReqType=LaundryStockRegister&outlet=D&nscode=D2")
        Assert.Contains("Cardiology 1 Bed Sheet Others 4", Text)
        Assert.DoesNotContain("Radiology", Text)
        ' An unknown code leaves its section showing "No Details !".
        Assert.Contains("OTHERS No Details !", Print("ReqType=LaundryStockRegister&outlet=O&nscode=ZZ"))
    End Sub

End Class
