' Prepares a map-drawing form: on load it fills its captions and list controls from shared string
' variables and records the PictureBox's starting size. On each map-type selection it resets the
' drawing state for that type. The selection handler derives a scale from the box's current size
' against that recorded size, replaces the box's image with a blank white bitmap, and swaps the
' pens and brushes used for drawing. The chosen type decides which display flags are raised and
' whether the colour and display lists come from radiallist or topolist. After a selection the
' navigation buttons and option groups are left disabled.
Partial Public Class ATSPicForm
    Inherits System.Windows.Forms.Form

    '結果の地図の描写パターンに関する変数

    '求めた座標点に関する変数

    '地図描写時の色分けに関わる変数

    '描写する画像の大きさに関わる変数

    '描写の有無に関する変数

    'Graphics オブジェクトへの色付けに関する変数

    '物件質点に設定する色の RGB に関する変数

    '描写時の球体地図の有無を表す変数

    Private Sub ATSPicForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        'タイトルの設定
        Me.Text = maptypelist(0)

        '地図描写ボタンの名前の設定
        MapDrawButton.Text = strdraw

        'Property グループボックスの名前の設定
        PropertyGroupBox.Text = strproperty

        '地図描写パターンの名前の設定
        With MapTypeCombo
            With .Items
                .Clear()
                Dim i As Integer
                For i = 1 To maptypelist.Length
                    .Add(maptypelist(i - 1))
                Next i
            End With
            ' Clearing the items leaves SelectedIndex at -1, so assigning 0 here raises
            ' MapTypeCombo_SelectedIndexChanged for the first entry.
            .SelectedIndex = 0
        End With

        '地図色の名前の設定
        With MapColorComboBox
            With .Items
                .Clear()
                ' The strchangecolor caption takes index 0, so each radiallist entry sits one
                ' index higher in this combo than in the array.
                .Add(strchangecolor)
                Dim i As Integer
                For i = 1 To radiallist.Length
                    .Add(radiallist(i - 1))
                Next i
            End With
            .SelectedIndex = 0
        End With

        'FontSize Label の名前の設定
        FontSizeLabel.Text = strfs

        '地図っコピーボタンの名前の設定
        MapCopyButton.Text = strcopy

        '地図表示個体の名前の設定
        With DisplayCheckedListBox.Items
            .Clear()
            Dim i As Integer
            For i = 1 To radiallist.Length
                ' Passing True adds each entry already checked, so every item starts out shown.
                .Add(radiallist(i - 1), True)
            Next i
        End With

        '熟達度地図グループボックスの名前の設定
        MasteryMapGroupBox.Text = strmastery

        'From ラベルの名前の設定
        FromLabel.Text = strfrom

        'To ラベルの名前の設定
        ToLabel.Text = strto

        '地図の保存ボタンの名前の設定
        MasterySaveButton.Text = strsave

        'Close ボタンの名前の設定
        MapCloseButton.Text = strclose

        'PictureBox のサイズを変数に設定
        With MapPicBox.Size
            ' These starting dimensions are the reference that picscale is measured against in
            ' MapTypeCombo_SelectedIndexChanged.
            wpic = .Width
            hpic = .Height
        End With

    End Sub

    ''' <summary>
    ''' Dispose is called on each pen and brush field before it is replaced, so every one of those
    ''' fields must already hold an object when this runs.
    ''' </summary>
    Private Sub MapTypeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MapTypeCombo.SelectedIndexChanged

        '選択された地図描写の方法
        With MapPicBox
            '地図描写スケールを設定
            picscale = Math.Min(.Size.Width / wpic, .Size.Height / hpic)

            '地図を描写する PictureBox のサイズを設定し，オブジェクトを生成
            .Image = New Bitmap(.Size.Width, .Size.Height)
            '地図を描写する PictureBox の背景を白にする
            Using g = System.Drawing.Graphics.FromImage(.Image)
                ' The bitmap follows the box's current size, and picscale follows the smaller
                ' ratio; for example, a 400x300 reference box now at 600x300 gives Min(1.5, 1.0) =
                ' 1.0.
                g.Clear(Color.White)
            End Using
        End With

        '地図描写パターンを記録
        maptype = MapTypeCombo.SelectedIndex

        '起動時にデフォルトで生成される描写情報
        displabel = 1
        dispframe = 1
        dispshade = 1
        ' Disposing the old pen or brush before replacing it releases its GDI resource at once
        ' rather than leaving it to the finalizer.
        framepen.Dispose()
        framepen = New Pen(Color.ForestGreen, 2)
        coordbrush.Dispose()
        coordbrush = New SolidBrush(Color.Firebrick)
        labelbrush.Dispose()
        labelbrush = New SolidBrush(Color.RoyalBlue)
        ' These three components start as an equal mid-gray on every selection, whatever the map
        ' type.
        trgbR = 190
        trgbG = 190
        trgbB = 190

        '地図のパターンによって生成される描写情報
        Select Case maptype
            ' Type 0 raises the coord, dome and ray flags, while every type from 1 up shares one
            ' setup raising the topo, edge and cell flags; flags set by the other branch are not
            ' cleared here.
            Case 0
                dispcoord = 1
                dispdome = 1
                dispinray = 1
                dispoutray = 1
                coordpen.Dispose()
                coordpen = New Pen(Color.Firebrick, 2)
                domepen.Dispose()
                domepen = New Pen(Color.DarkOrange, 2)
                framebrush.Dispose()
                framebrush = New SolidBrush(Color.ForestGreen)
                domebrush.Dispose()
                domebrush = New SolidBrush(Color.DarkOrange)
            Case Is >= 1
                disptopo = 1
                dispedge = 1
                dispcell = 1
                voropen.Dispose()
                voropen = New Pen(Color.RoyalBlue, 2)
                topobrush.Dispose()
                topobrush = New SolidBrush(Color.RoyalBlue)
                vorobrush.Dispose()
                vorobrush = New SolidBrush(Color.Red)
                hsbH = 0.0
                hsbS = 1.0
        End Select

        'タイトルの設定
        Me.Text = maptypelist(maptype)

        '地図色の名前の設定
        With MapColorComboBox
            With .Items
                .Clear()
                .Add(strchangecolor)
                Select Case maptype
                    Case 0
                        Dim i As Integer
                        For i = 1 To radiallist.Length
                            .Add(radiallist(i - 1))
                        Next i
                    Case Is >= 1
                        Dim i As Integer
                        ' Higher map types list fewer entries: with four topolist entries, maptype
                        ' 1 loops to 4 and adds all of them, while maptype 2 loops to 3 and drops
                        ' the last.
                        For i = 1 To topolist.Length - (maptype - 1)
                            .Add(topolist(i - 1))
                        Next i
                End Select
            End With
            .SelectedIndex = 0
        End With

        '地図表示個体の名前の設定
        With DisplayCheckedListBox.Items
            .Clear()
            Select Case maptype
                Case 0
                    Dim i As Integer
                    For i = 1 To radiallist.Length
                        .Add(radiallist(i - 1), True)
                    Next i
                Case Is >= 1
                    Dim i As Integer
                    ' This uses the same count as the colour list, so both controls hold the same
                    ' leading topolist entries, all added checked.
                    For i = 1 To topolist.Length - (maptype - 1)
                        .Add(topolist(i - 1), True)
                    Next i
            End Select
        End With

        'MapUpButton　の無効化
        MapUpButton.Enabled = False

        'MapDownButton　の無効化
        MapDownButton.Enabled = False

        'MapToRightButton　の無効化
        MapToRightButton.Enabled = False

        'MapToLeftButton　の無効化
        MapToLeftButton.Enabled = False

        'Property グループボックスの無効化
        PropertyGroupBox.Enabled = False

        '地図表示個体リストの無効化
        DisplayCheckedListBox.Enabled = False

        '熟達度地図グループボックスの無効化
        MasteryMapGroupBox.Enabled = False

    End Sub

End Class
