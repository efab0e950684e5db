' The page's own paging: the signed-in user's group widgets and the Next/Prev buttons.
<TestFixture> Public Class PageTests

    ''' <summary>
    ''' The page as the web server builds it from InsDashBoard.aspx, with the hidden page number.
    ''' </summary>
    Private Class DashboardPage
        Inherits Insurance_InsDashBoard

        Public Sub New()
            hidCurpage = New UI.HtmlControls.HtmlInputHidden With {.Value = "1"}
        End Sub

        Public ReadOnly Property CurrentPage As String
            Get
                Return hidCurpage.Value
            End Get
        End Property

        Public Sub ClickNext()
            btnNext_ServerClick(Me, EventArgs.Empty)
        End Sub

        Public Sub ClickPrev()
            btnPrev_ServerClick(Me, EventArgs.Empty)
        End Sub
    End Class

    <SetUp> Public Sub SetUp()
        Reset()
        Exec("INSERT INTO app_user VALUES ('admin', 'HO1', 'G1'), ('other', 'HO1', 'G2')")
        Exec("INSERT INTO dashboard_setting VALUES ('G1', 'IN', 'InsReimbursmentStatus', 2), ('G1', 'IN', 'InsProcedureStatus', 1), ('G1', 'IN', 'InsSurgeryStatus', 3), ('G1', 'IN', 'ExpDoctorDetails', 4), ('G1', 'IN', 'ExpHospitalDetails', 5), ('G2', 'IN', 'EMRRejectionDetails', 1)")
        Request("", "admin")
    End Sub

    <Test> Public Sub DrawDashboardNewListsTheSignedInUsersGroupWidgets()
        Assert.That(Insurance_InsDashBoard.DrawDashboardNew(Params()), [Is].EqualTo("InsProcedureStatus,InsReimbursmentStatus,InsSurgeryStatus,ExpDoctorDetails,ExpHospitalDetails,"))
        ' A user in no group has no widgets.
        Request("", "nobody")
        Assert.That(Insurance_InsDashBoard.DrawDashboardNew(Params()), [Is].Empty)
    End Sub

    <Test> Public Sub NextThenPrevMovesThePageForwardAndBack()
        Dim page As New DashboardPage()

        page.ClickNext()
        Assert.That(page.CurrentPage, [Is].EqualTo("2"))
        page.ClickPrev()
        Assert.That(page.CurrentPage, [Is].EqualTo("1"))
    End Sub

End Class
