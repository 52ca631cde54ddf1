''' <summary>
''' Shows an about dialog for the grid passed to SetGrid. On load, it titles the window after the
''' grid's parent, shows the assembly file version with the grid's display mode, and hides the
''' purchase prompts if the grid's serial check passes. SetGrid must run before Load, since the
''' display mode and serial calls are outside any Try.
''' </summary>
Friend Class AboutForm

    Private grid As grdView

    Public Sub SetGrid(ByRef view As grdView)
        grid = view
    End Sub

    Private Sub AboutForm_Load(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim displayMode As String

        ' If reading the parent's name throws, the title falls back to plain "About".
        Try
            Me.Text = "RenteTia in " & grid.Parent.Name
        Catch ex As Exception
            Me.Text = "About"
        End Try

        displayMode = grid.GetDisplayMode()
        Try
            ' If the assembly's file version can't be read, the version is left blank but the
            ' display mode still shows.
            VersionLabel.Text = "Version: " & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion & " - " & displayMode
        Catch ex As Exception
            VersionLabel.Text = "Version:  - " & displayMode
        End Try

        ' When the serial check fails, the labels and link keep their designer defaults.
        If grid.ValidateSerialNumber() Then
            LicenseLabel.Text = "This product is licensed."
            UnregisteredLabel.Visible = False
            BuyNowLink.Visible = False
        End If

    End Sub

    Private Sub OkButton_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Me.Close()
    End Sub

    Private Sub BuyNowLink_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles BuyNowLink.Click
        System.Diagnostics.Process.Start("http://www.gridcontrol.example/purchase.html")
    End Sub

    Private Sub EmailLink_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles EmailLink.Click
        System.Diagnostics.Process.Start("Mailto:support@gridcontrol.example")
    End Sub

    Private Sub WebsiteLink_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles WebsiteLink.Click
        System.Diagnostics.Process.Start("http://www.gridcontrol.example")
    End Sub

End Class
