' Closes the map form and maps a hue angle plus two bounds to one colour-channel value. The hue
' helper first wraps the angle into 0–360 degrees, then picks one of four piecewise segments: a
' rising ramp, a plateau at the upper bound, a falling ramp, and a floor at the lower bound.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Math

Partial Public Class ATSPicForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Hides rather than disposes the form, and re-enables the button on TopForm that displays it.
    ''' </summary>
    Private Sub MapCloseButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MapCloseButton.Click
        Me.Hide()
        TopForm.DisplayButton_ATS.Enabled = True
    End Sub

    ''' <summary>
    ''' Example: hh = 30, mm1 = 0, mm2 = 1 gives 0.5 on the rising ramp; hh = -30 wraps to 330 and
    ''' returns mm1.
    ''' </summary>
    Private Function pGetRGB(ByVal hh As Single, ByVal mm1 As Single, ByVal mm2 As Single) As Single

        While hh < 0.0F
            hh = hh + 360.0F
        End While

        While hh > 360.0F
            hh = hh - 360.0F
        End While

        Dim p As Single

        If hh < 60.0F Then
            p = mm1 + (mm2 - mm1) * hh / 60.0F
        End If

        If hh >= 60.0F And hh < 180.0F Then
            p = mm2
        End If

        If hh >= 180.0F And hh < 240.0F Then
            p = mm1 + (mm2 - mm1) * (240.0F - hh) / 60.0F
        End If

        If hh >= 240.0F And hh <= 360.0F Then
            p = mm1
        End If

        Return p
    End Function
End Class
