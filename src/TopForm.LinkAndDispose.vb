' Part of the main form that opens a web page in the default browser when the link label is
' clicked, and frees the designer's components on dispose.
Partial Public Class TopForm
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナで必要です。

    Private Sub NTTLinkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles NTTLinkLabel.LinkClicked
        ' Marks the link visited so the label changes color.
        NTTLinkLabel.LinkVisited = True
        System.Diagnostics.Process.Start("http://www.author-site.example/~author/exmk/index.htm")
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sits in Finally so the base form is disposed even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
