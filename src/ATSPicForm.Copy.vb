' Copies the map image shown in MapPicBox to the system clipboard when MapCopyButton is clicked.
Imports Microsoft.Office.Interop

Imports System
Imports System.Resources
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms


Partial Public Class ATSPicForm
    Inherits System.Windows.Forms.Form


#Region " Windows フォーム デザイナで生成されたコード "

#End Region


#Region " Windows フォーム エディタで生成されたコード "

    Private Sub MapCopyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MapCopyButton.Click
        ' If MapPicBox has no image, this throws ArgumentNullException; this overload does not
        ' keep the data on the clipboard after the application exits.
        System.Windows.Forms.Clipboard.SetDataObject(MapPicBox.Image)
    End Sub

#End Region

End Class
