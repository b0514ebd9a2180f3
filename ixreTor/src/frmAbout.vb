Imports calratorLib

Public Enum itemDropped
    idpAttachment = 1
    idpURL
    idpText
End Enum

Partial Public Class frmAbout
    Inherits System.Windows.Forms.Form

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FormInit(Me, HelpProvider1, False)

        PictureBox1.Image = __klvLibEnv.appIcon.ToBitmap
        lblVersion.Text = syvaFen.KnowEnv.appVersion(False)
        lblBuild.Text = syvaFen.KnowEnv.appVersion(True)

        'get copyright att
        For Each attrib As Object In System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(False)
            ' The type test is exact, so a derived attribute would not match; if none matches, the
            ' label keeps its designer text.
            If attrib.GetType Is GetType(System.Reflection.AssemblyCopyrightAttribute) Then
                lblCopyright.Text = __klvLibEnv.engineRes.resGetString("#copyright", attrib.copyright)
            End If
        Next

        ' Nonzero Ticks converts to True, so a default date with zero ticks leaves the beta label
        ' untouched.
        If frmDocLister.betaDate.Ticks Then lblBeta.Text = syvaFen.KnowEnv.libRes.resGetString("#BetaText", _
                                                                                      Format(frmDocLister.betaDate, "d"))

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://www.docsvendor.example")
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        ' The buy-now address comes from the engine resources rather than being fixed here.
        System.Diagnostics.Process.Start(__klvLibEnv.engineRes.resGetString("#urlBuyNow"))
    End Sub

End Class
