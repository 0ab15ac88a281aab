''' <summary>
''' Draws item-coordinate maps from values typed into the coordinate form's grid and checks them
''' through the map and dome forms. One test compares the rendered pixels before and after the
''' turn-right button for two map types. The other draws with one item at the origin and checks that
''' the follow-up controls become enabled.
''' </summary>
Public Class MapTests

    ''' <summary>
    ''' Encodes the current image as BMP bytes so that two renderings can be compared byte for byte.
    ''' </summary>
    Private Shared Function Pixels(box As PictureBox) As Byte()
        Using ms As New IO.MemoryStream()
            box.Image.Save(ms, Imaging.ImageFormat.Bmp)
            Return ms.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub RightButtonTurnsTheRadialMapAndLeavesThe2DMap()
        Run(Sub()
                Dim coords = {{"Q1", 0.3, 0.1, 0.4}, {"Q2", -0.5, 0.2, 0.6}, {"Q3", 0.2, -0.7, 0.3}, {"Q4", 0.6, 0.5, -0.2}}
                With Global.dalratec.My.MyProject.Forms.ATScoordForm.ATScoordGridView
                    .ColumnCount = 4
                    .RowCount = 5
                    ' Grid row 0 is left unfilled; items go in rows 1 to 4, each with its label
                    ' followed by three coordinates.
                    For i = 0 To 3
                        For j = 0 To 3
                            .Item(j, i + 1).Value = coords(i, j)
                        Next
                    Next
                End With
                Dim map = Global.dalratec.My.MyProject.Forms.ATSPicForm
                map.Show()
                map.MapTypeCombo.SelectedIndex = 0
                Press(map.MapDrawButton)
                Dim drawn = Pixels(map.MapPicBox)
                Press(map.MapToRightButton)
                ' For map type 0 the right button must change the picture; for type 2 it must
                ' leave the picture unchanged.
                Assert.NotEqual(drawn, Pixels(map.MapPicBox))

                map.MapTypeCombo.SelectedIndex = 2
                Press(map.MapDrawButton)
                drawn = Pixels(map.MapPicBox)
                Press(map.MapToRightButton)
                Assert.Equal(drawn, Pixels(map.MapPicBox))
                map.Hide()
            End Sub)
    End Sub

    <Fact>
    Public Sub BothMapsDrawAnItemAtTheOrigin()
        Run(Sub()
                With Global.dalratec.My.MyProject.Forms.ATScoordForm.ATScoordGridView
                    .ColumnCount = 4
                    .RowCount = 3
                    For j = 0 To 3
                        ' Q1 sits at zero on every axis and Q2 at 0.5 on every axis.
                        .Item(j, 1).Value = If(j = 0, "Q1", CObj(0.0))
                        .Item(j, 2).Value = If(j = 0, "Q2", CObj(0.5))
                    Next
                End With
                Dim dome = Global.dalratec.My.MyProject.Forms.ATSDomeForm
                dome.Show()
                Press(dome.RadialDrawButton)
                Assert.True(dome.RadialCopyButton.Enabled)
                dome.Hide()
                Dim map = Global.dalratec.My.MyProject.Forms.ATSPicForm
                map.Show()
                ' Each of the three map types must draw and enable the property group.
                For t = 0 To 2
                    map.MapTypeCombo.SelectedIndex = t
                    Press(map.MapDrawButton)
                    Assert.True(map.PropertyGroupBox.Enabled)
                Next
                map.Hide()
            End Sub)
    End Sub

End Class
