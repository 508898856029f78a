' Rescales a whole control tree for the current screen by walking it recursively, parent first and
' then every child with the same factors. For an ordinary control, the font is multiplied by the Y
' factor and the DPI factor, and top-left or unanchored controls get their size and position
' multiplied. Known control types then get their own inner measurements scaled, and at most one
' type block applies to each control. A form takes a separate path: it is recorded in
' _skalierte_Forms so it is processed only once, it is sized to the screen at the origin, and it
' goes through Controls_Design_anpassen before its children are visited. Library-wide defaults of
' SmartGrid and DetailView items are multiplied once, behind a shared flag. Gerätetyp decides
' which images are swapped for VGA versions, while Font_Scaling and Font_x86 decide whether text
' sizes change and which font family is used.
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Drawing.Font
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Windows.Forms



Imports Resco.Controls.AdvancedList
Imports Resco.Controls.OutlookControls
Imports Resco.Controls.CommonControls
Imports Resco.Controls.SmartGrid
Imports Resco.Controls.DetailView
Imports Resco.Controls.ScrollBar
Imports Resco.Controls.Keyboard
Imports OpenNETCF.Windows.Forms

Imports MideVo_Controls

Imports NorbeTia.Formeln
Imports NorbeTia.Basis
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Platforminfo
Imports NorbeTia.Platforminfo.Platforminfo


Partial Public NotInheritable Class Funktionen


#Region "Skalieren"
    ''' <summary>
    ''' Recursive entry point for a form or any control. The factors given here are handed unchanged
    ''' to every child. A factor pair of exactly 1,1 only does the image-button handling on each
    ''' control and then recurses.
    ''' </summary>
    Public Shared Sub Skalieren(ByVal ctrl As Control, Optional ByVal Faktor_X As Double = 0, Optional ByVal Faktor_Y As Double = 0)
        ' ******************************************************************************
        ' Skaliert alle DY-Controls und Kindelemente auf der übergebenen Form
        ' Mögliche Faktoren: 1,33      (Hermes      => Ipaq DA)
        '                    2         (Hermes      => Ipaq VGA Client)
        '                    2.25      (Ipaq DA     => Ipaq VGA Client)
        '                    1.71428   (Ipaq DA     => HP 410)
        '                    1.28         (Ipaq DA     => HP 210)
        ' Maximal-Faktor: 2
        ' ******************************************************************************
        Dim Title_skaliert As Boolean = False
        ' Zero is the marker for "not given", so an explicit factor of zero cannot be requested.
        ' Each axis falls back on its own, e.g. Skalieren(c, 2) uses 2 for X and
        ' Skalierungsfaktor_Y for Y.
        If Faktor_X = 0 Then Faktor_X = Skalierungsfaktor_X
        If Faktor_Y = 0 Then Faktor_Y = Skalierungsfaktor_Y

        ' These are shared defaults of the library classes, so they may be multiplied only once;
        ' repeating them on each call would compound, e.g. a default row height of 20 at factor 2
        ' would become 40, then 80. They use the global factors, not the ones passed in.
        If _Skalierung_einmalige_Parameter_durchgeführt = False Then
            Resco.Controls.SmartGrid.SmartGrid.DefaultRowHeight = Resco.Controls.SmartGrid.SmartGrid.DefaultRowHeight * Skalierungsfaktor_Y
            Resco.Controls.SmartGrid.SmartGrid.DefaultColumnWidth = Resco.Controls.SmartGrid.SmartGrid.DefaultColumnWidth * Skalierungsfaktor_X
            Resco.Controls.SmartGrid.SmartGrid.DefaultColumnMinimumWidth = Resco.Controls.SmartGrid.SmartGrid.DefaultColumnMinimumWidth * Skalierungsfaktor_X

            Resco.Controls.DetailView.Item.ItemSpacing = Resco.Controls.DetailView.Item.ItemSpacing * Skalierungsfaktor_Y
            ' The rounded-corner size of DetailView items is scaled only when fonts are scaled
            ' too; spacing is always scaled.
            If Font_Scaling = True Then
                Resco.Controls.DetailView.Item.ItemRoundedCornerSize = Resco.Controls.DetailView.Item.ItemRoundedCornerSize * Skalierungsfaktor_X
            End If

            _Skalierung_einmalige_Parameter_durchgeführt = True
        End If

        ' Everything inside this Try decides how ctrl itself is changed. Each Exit Try jumps past
        ' it to the child loop below, so children are still scaled after every early exit.
        Try

            If Not (TypeOf ctrl Is Form) Then

                'Am PPC ImageButtons austauschen
                If TypeOf ctrl Is MideVo_Controls.ImageButton_MideVo Then
                    ' Disabled buttons keep their images as they are here. At factor 1, a stored
                    ' VGA image is disposed and cleared; at any other factor, the current default
                    ' image is remembered as the VGA image if none is stored yet.
                    If ctrl.Enabled = True Then
                        If Faktor_X = 1 AndAlso Faktor_Y = 1 Then
                            If Not (CType(ctrl, MideVo_Controls.ImageButton_MideVo).ImageVgaDefault Is Nothing) Then
                                CType(ctrl, MideVo_Controls.ImageButton_MideVo).ImageVgaDefault.Dispose()
                                CType(ctrl, MideVo_Controls.ImageButton_MideVo).ImageVgaDefault = Nothing
                            End If
                        Else
                            With CType(ctrl, MideVo_Controls.ImageButton_MideVo)
                                If .ImageVgaDefault Is Nothing Then .ImageVgaDefault = .ImageDefault
                            End With
                        End If
                    End If
                    ' On the EP30 VGA device, the stored VGA image replaces the default image
                    ' whatever the factor or the enabled state.
                    Select Case Gerätetyp
                    Case mögliche_Gerätetypen.EP30_VGA
                        With CType(ctrl, MideVo_Controls.ImageButton_MideVo)
                            If Not .ImageVgaDefault Is Nothing Then .ImageDefault = .ImageVgaDefault
                        End With
                    End Select
                End If

                ' At factor 1 no geometry or font changes are needed. The exit still lets the loop
                ' below recurse into the children with 1,1.
                If Faktor_X = 1 AndAlso Faktor_Y = 1 Then Exit Try

                ' A panel skips the font step and sets Title_skaliert, so none of the type blocks
                ' below apply to it. Its size and position are still scaled by the anchor step.
                If Not (TypeOf ctrl Is Panel) Then 'Panel resized nicht mit, darum erst unten skalieren
                    Try
                        ' An empty Font_x86 keeps the control's own font family; otherwise that
                        ' family replaces it. The new size is old size × Faktor_Y × DPI factor,
                        ' e.g. 9 pt × 1.33 × 1 = 11.97 pt. Controls that reject a font change
                        ' raise NotSupportedException, which is ignored.
                        If Font_x86 = String.Empty Then
                            If Font_Scaling = True Then  'Aufpassen, dass die Schriften nicht zu gross werden, sonst auf Zeilen-Darstellung in der Ribbon - Toolbar achten!
                                ctrl.Font = New Font(ctrl.Font.Name, CSng(ctrl.Font.Size * Faktor_Y * Skalierung_DPI_Faktor()), ctrl.Font.Style)
                            End If
                        Else
                            If Font_Scaling = True Then
                                ctrl.Font = New Font(Font_x86, CSng(ctrl.Font.Size * Faktor_Y * Skalierung_DPI_Faktor()), ctrl.Font.Style)
                            End If
                        End If
                    Catch ex As System.NotSupportedException
                    End Try
                Else
                    Title_skaliert = True
                End If

                ' Fill-docked controls are sized by their parent and are left alone. Only Top+Left
                ' (the two flag values added give the combined flag) or no anchor are scaled;
                ' Bottom+Right or all four sides are not moved here. At factor 2, location (10,
                ' 20) and size (100, 30) become (20, 40) and (200, 60), with the Double products
                ' converted back to Integer.
                If ctrl.Dock = DockStyle.Fill Then
                ElseIf ctrl.Anchor = AnchorStyles.Top + AnchorStyles.Left OrElse ctrl.Anchor = AnchorStyles.None Then
                    'oben links positionierte Controls
                    ctrl.Size = New Size(ctrl.Size.Width * Faktor_X, ctrl.Size.Height * Faktor_Y)
                    ctrl.Location = New Point(ctrl.Location.X * Faktor_X, ctrl.Location.Y * Faktor_Y)
                ElseIf ctrl.Anchor = AnchorStyles.Bottom + AnchorStyles.Left + AnchorStyles.Right + AnchorStyles.Top Then
                End If

                ' From here on, each type block checks and then sets Title_skaliert, so only the
                ' first matching block runs for a control. The order of the blocks therefore
                ' decides which block handles a control that matches several types.
                If Not Title_skaliert AndAlso TypeOf ctrl Is ListView Then
                    Title_skaliert = True
                    With CType(ctrl, ListView)
                        For i As Integer = 0 To .Columns.Count - 1
                            With .Columns.Item(i)
                                .Width = .Width * Faktor_X
                            End With
                        Next
                    End With
                End If

                ' Image lists are replaced with copies rescaled by Skaliere_ImageList. Each row
                ' template is scaled through its own Scale call, and then text-cell fonts and
                ' button-cell image lists are adjusted on top. Other cell kinds rely only on the
                ' template's Scale.
                If Not Title_skaliert AndAlso TypeOf ctrl Is MideVo_Controls.AdvancedList_MideVo Then
                    Title_skaliert = True
                    With CType(ctrl, MideVo_Controls.AdvancedList_MideVo)
                        'ImageListen skalieren
                        For i As Integer = 0 To .ImageLists.Count - 1
                            .ImageLists(i) = Skaliere_ImageList(.ImageLists(i), 0, 0)
                        Next
                        For i As Integer = 0 To .Templates.Count - 1
                            Dim tZeile As Resco.Controls.AdvancedList.BaseTemplate = .Templates(i)
                            tZeile.Scale(Faktor_X, Faktor_Y)
                            For j As Integer = 0 To tZeile.CellTemplates.Count - 1
                                If TypeOf tZeile.CellTemplates(j) Is Resco.Controls.AdvancedList.TextCell Then
                                    If Font_Scaling = True Then  'Aufpassen, dass die Schriften nicht zu gross werden, sonst auf Zeilen-Darstellung in der Ribbon - Toolbar achten!
                                        With CType(tZeile.CellTemplates(j), Resco.Controls.AdvancedList.TextCell)
                                            If Font_x86 = String.Empty Then
                                                .TextFont = New Font(.TextFont.Name, CSng(.TextFont.Size * Faktor_Y * Skalierung_DPI_Faktor()), .TextFont.Style)
                                            Else
                                                .TextFont = New Font(Font_x86, CSng(.TextFont.Size * Faktor_Y * Skalierung_DPI_Faktor()), .TextFont.Style)
                                            End If
                                        End With
                                    End If
                                ElseIf TypeOf tZeile.CellTemplates(j) Is Resco.Controls.AdvancedList.ButtonCell Then
                                    With CType(tZeile.CellTemplates(j), Resco.Controls.AdvancedList.ButtonCell)
                                        .ImageList = Skaliere_ImageList(.ImageList, 0, 0)
                                    End With
                                Else 'Sonstige ist bereits oben erledigt
                                End If
                            Next
                        Next
                    End With
                End If

                ' TextOnly buttons just get StretchImage turned on and keep their text and image
                ' positions. For other styles, MaxStretchImageSize is handled per device; a width
                ' and height both of -1 mean no limit has been set.
                If Not Title_skaliert AndAlso TypeOf ctrl Is MideVo_Controls.ImageButton_MideVo Then
                    Title_skaliert = True
                    With CType(ctrl, MideVo_Controls.ImageButton_MideVo)
                        Select Case .ButtonStyle
                        Case Resco.Controls.OutlookControls.ImageButton.ButtonType.TextOnly
                            .StretchImage = True
                        Case Else
                            Select Case Gerätetyp
                            ' On the EP30 VGA device only a limit that is already set gets scaled.
                            ' No limit is created from the image size there.
                            Case mögliche_Gerätetypen.EP30_VGA
                                If Not .ImageDefault Is Nothing Then
                                    If .StretchImage = True Then
                                        If .MaxStretchImageSize.Width <> -1 OrElse .MaxStretchImageSize.Height <> -1 Then
                                            .MaxStretchImageSize = New Size(.MaxStretchImageSize.Width * Faktor_X, .MaxStretchImageSize.Height * Faktor_Y)
                                        End If
                                    End If
                                End If
                            ' On other devices a missing limit is derived from the image, and
                            ' stretching is turned on. For example, a 32×32 image at factor 1.33
                            ' gives a limit of about 43×43.
                            Case Else
                                If Not .ImageDefault Is Nothing Then
                                    If .StretchImage = True Then
                                        If .MaxStretchImageSize.Width <> -1 OrElse .MaxStretchImageSize.Height <> -1 Then
                                            .MaxStretchImageSize = New Size(.MaxStretchImageSize.Width * Faktor_X, .MaxStretchImageSize.Height * Faktor_Y)
                                        Else
                                            .MaxStretchImageSize = New Size(.ImageDefault.Size.Width * Faktor_X, .ImageDefault.Size.Height * Faktor_Y)
                                            .StretchImage = True
                                        End If
                                    Else
                                        .MaxStretchImageSize = New Size(.ImageDefault.Size.Width * Faktor_X, .ImageDefault.Size.Height * Faktor_Y)
                                        .StretchImage = True
                                    End If
                                End If
                            End Select
                            ' A -1 coordinate is kept as the automatic position and the other
                            ' coordinate is scaled, e.g. (-1, 10) at factor 2 becomes (-1, 20).
                            ' The same rule holds for the image location below.
                            If .TextLocation.X <> -1 OrElse .TextLocation.Y <> -1 Then
                                .TextLocation = New System.Drawing.Point(If(.TextLocation.X = -1, -1, .TextLocation.X * Faktor_X), If(.TextLocation.Y = -1, -1, .TextLocation.Y * Faktor_Y))
                            End If
                            If .ImageLocation.X <> -1 OrElse .ImageLocation.Y <> -1 Then
                                .ImageLocation = New System.Drawing.Point(If(.ImageLocation.X = -1, -1, .ImageLocation.X * Faktor_X), If(.ImageLocation.Y = -1, -1, .ImageLocation.Y * Faktor_Y))
                            End If
                        End Select
                    End With
                End If

                ' The title and scroll button heights and the list's scrollbar width are scaled
                ' directly. The nested call with 1,1 stops at the factor-one exit for the list
                ' itself and then recurses with 1,1 into the list's children.
                If Not Title_skaliert AndAlso TypeOf ctrl Is ctrlMenü Then
                    Title_skaliert = True
                    With CType(ctrl, ctrlMenü)
                        .cmdTitel.Height = .cmdTitel.Height * Faktor_Y
                        .cmdBlättern_Rechts.Height = .cmdBlättern_Rechts.Height * Faktor_Y
                        With .AdvancedList1
                            .ScrollbarWidth = .ScrollbarWidth * Faktor_X
                        End With
                        Skalieren(.AdvancedList1, 1, 1) ': Schriftgrösse wird dort zurückgesetzt!!!
                    End With
                End If

                ' The header height, row header width, row height and scroll sizes are always
                ' scaled. Column minimum widths are always scaled, but column widths, the header
                ' font and style fonts only change when Font_Scaling is on.
                If Not Title_skaliert AndAlso TypeOf ctrl Is Resco.Controls.SmartGrid.SmartGrid Then
                    Title_skaliert = True
                    With CType(ctrl, Resco.Controls.SmartGrid.SmartGrid)
                        .ColumnHeaderHeight = .ColumnHeaderHeight * Faktor_Y
                        If Font_Scaling = True Then  'Aufpassen, dass die Schriften nicht zu gross werden, sonst auf Zeilen-Darstellung in der Ribbon - Toolbar achten!
                            If Font_x86 = String.Empty Then
                                .HeaderFont = New Font(.HeaderFont.Name, CSng(.HeaderFont.Size * Faktor_Y * Skalierung_DPI_Faktor()), .HeaderFont.Style)
                            Else
                                .HeaderFont = New Font(Font_x86, CSng(.HeaderFont.Size * Faktor_Y * Skalierung_DPI_Faktor()), .HeaderFont.Style)
                            End If
                        End If
                        .RowHeaderWidth = .RowHeaderWidth * Faktor_X
                        .RowHeight = .RowHeight * Faktor_Y
                        .ScrollHeight = .ScrollHeight * Faktor_Y
                        .ScrollWidth = .ScrollWidth * Faktor_X
                        For i As Integer = 0 To .Columns.Count - 1
                            With .Columns.Item(i)
                                .MinimumWidth = .MinimumWidth * Faktor_X
                                If Font_Scaling = True Then  'Aufpassen, dass die Schriften nicht zu gross werden, sonst auf Zeilen-Darstellung in der Ribbon - Toolbar achten!
                                    .Width = .Width * Faktor_X
                                End If
                            End With
                        Next
                        If Font_Scaling = True Then  'Aufpassen, dass die Schriften nicht zu gross werden, sonst auf Zeilen-Darstellung in der Ribbon - Toolbar achten!
                            'Styles skalieren:
                            For i As Integer = 0 To .Styles.Count - 1
                                With .Styles.Item(i)
                                    If Font_x86 = String.Empty Then
                                        .Font = New Font(.Font.Name, CSng(.Font.Size * Faktor_Y * Skalierung_DPI_Faktor()), .Font.Style)
                                    Else
                                        .Font = New Font(Font_x86, CSng(.Font.Size * Faktor_Y * Skalierung_DPI_Faktor()), .Font.Style)
                                    End If
                                    'Die Rows werden von der Grid-Font bestimmt!
                                End With
                            Next
                        End If
                        ' On both EP30 device types, the vertical scrollbar width is divided back
                        ' by the X factor, e.g. 20 px at factor 2 becomes 10 px.
                        Select Case (Gerätetyp)
                        Case mögliche_Gerätetypen.EP30_VGA, mögliche_Gerätetypen.EP30_QVGA
                            If Not (.VScrollBar Is Nothing) Then .VScrollBar.Width = .VScrollBar.Width / Faktor_X 'Damit die Scrollbar nicht sooo hoch wird in VGA
                        End Select
                    End With
                End If

                If Not Title_skaliert AndAlso TypeOf ctrl Is DetailView_MideVo Then
                    Title_skaliert = True
                    With CType(ctrl, DetailView_MideVo)
                        'Am PPC (EP30) muss die Zeilengrösse insofern ergänzt werden, als dass die Zeilen grösser werden wegen den grösseren Schriften
                        If Font_Scaling = True OrElse .PagesLocation = Resco.Controls.DetailView.RescoPagesLocation.TopLeft Then 'Bei neuer Version Modus auf Buttonbar (UNabhängig von Font_scaling) PagerHeight anpassen;
                            ' A PagerHeight of -1 means unset and is kept. The DPI factor joins
                            ' the product only when the pages sit at Top, e.g. 20 × 2 × 1.5 = 60
                            ' there, but 20 × 2 = 40 at TopLeft.
                            If .PagerHeight <> -1 Then CType(ctrl, DetailView_MideVo).PagerHeight = .PagerHeight * (Faktor_Y * If(.PagesLocation = Resco.Controls.DetailView.RescoPagesLocation.Top, Skalierung_DPI_Faktor(), 1))
                        End If
                        ' The same -1 convention applies to separator, label and scrollbar widths,
                        ' which scale on the X axis.
                        If .SeparatorWidth <> -1 Then CType(ctrl, DetailView_MideVo).SeparatorWidth = .SeparatorWidth * Faktor_X
                        If .LabelWidth <> -1 Then CType(ctrl, DetailView_MideVo).LabelWidth = .LabelWidth * Faktor_X
                        If .ScrollbarWidth <> -1 Then CType(ctrl, DetailView_MideVo).ScrollbarWidth = .ScrollbarWidth * Faktor_X

                        For i As Integer = 0 To .Items.Count - 1
                            'ItemFonts müssen immer angepasst werden, denn für Auto Height werden die Schrift-Größen nicht berücksichtigt
                            With .Items.Item(i)
                                If Font_Scaling = True Then  'Aufpassen, dass die Schriften nicht zu gross werden, sonst auf Zeilen-Darstellung in der Ribbon - Toolbar achten!
                                    If Font_x86 = String.Empty Then
                                        .LabelFont = New Font(.LabelFont.Name, CSng(.LabelFont.Size * Faktor_Y * Skalierung_DPI_Faktor()), .LabelFont.Style)
                                        .TextFont = New Font(.TextFont.Name, CSng(.TextFont.Size * Faktor_Y * Skalierung_DPI_Faktor()), .TextFont.Style)
                                    Else
                                        ' With Font_x86 set, two points are taken off after
                                        ' scaling, e.g. 9 pt at factor 1 and DPI factor 1 gives 7
                                        ' pt.
                                        .LabelFont = New Font(Font_x86, CSng(.LabelFont.Size * Faktor_Y * Skalierung_DPI_Faktor() - 2), .LabelFont.Style)
                                        .TextFont = New Font(Font_x86, CSng(.TextFont.Size * Faktor_Y * Skalierung_DPI_Faktor() - 2), .TextFont.Style)
                                    End If
                                End If
                            End With
                            ' Automatic heights are switched off, so the heights scaled on the
                            ' following lines are the ones in effect. Each -1 dimension stays
                            ' unset.
                            If Not (TypeOf .Items.Item(i) Is ItemPageBreak_MideVo) Then
                                'Dieser wird nicht dargestellt und die Eigenschaften gelten für die Gruppe = alles Darauffolgende
                                With .Items.Item(i)
                                    .AutoHeight = False
                                    .LabelAutoHeight = False
                                    If .LabelHeight <> -1 Then .LabelHeight = .LabelHeight * Faktor_Y
                                    If .LabelWidth <> -1 Then .LabelWidth = .LabelWidth * Faktor_X
                                    If .Height <> -1 Then .Height = .Height * Faktor_Y
                                    If .ItemWidth <> -1 Then .ItemWidth = .ItemWidth * Faktor_X
                                End With

                            End If
                            ' The picture's rectangle on the detail view is scaled per component,
                            ' and each product is cast to Integer, e.g. (10, 10, 50, 40) at factor
                            ' 2 becomes (20, 20, 100, 80).
                            If TypeOf .Items.Item(i) Is ItemPicture_MideVo Then
                                'Alle images, welche in der designer definition nicht verkleinert oder vergrössert werden, müssen in Abhängigkeit der Bildschirmauflösung skaliert werden.
                                With CType(.Items.Item(i), ItemPicture_MideVo)
                                    .XY_Position_auf_Detailview = New Rectangle(CType(.XY_Position_auf_Detailview.X * Faktor_X, Integer), CType(.XY_Position_auf_Detailview.Y * Faktor_Y, Integer), CType(.XY_Position_auf_Detailview.Width * Faktor_X, Integer), CType(.XY_Position_auf_Detailview.Height * Faktor_Y, Integer))
                                End With
                            End If
                        Next
                    End With
                End If

                ' Every toolbar item gets its font (when font scaling is on) and its CustomSize
                ' scaled. On both EP30 device types, the item's VGA image replaces its default
                ' image when one exists.
                If Not Title_skaliert AndAlso TypeOf ctrl Is Resco.Controls.CommonControls.ToolbarControl Then
                    Title_skaliert = True
                    With CType(ctrl, Resco.Controls.CommonControls.ToolbarControl)
                        For i As Integer = 0 To .Items.Count - 1
                            With .Items.Item(i)
                                If Font_Scaling = True Then  'Aufpassen, dass die Schriften nicht zu gross werden, sonst auf Zeilen-Darstellung in der Ribbon - Toolbar achten!
                                    If Font_x86 = String.Empty Then
                                        .Font = New Font(.Font.Name, CSng(.Font.Size * Faktor_Y * Skalierung_DPI_Faktor()), .Font.Style)
                                    Else
                                        .Font = New Font(Font_x86, CSng(.Font.Size * Faktor_Y * Skalierung_DPI_Faktor()), .Font.Style)
                                    End If
                                End If
                                .CustomSize = New Size(.CustomSize.Width * Faktor_X, .CustomSize.Height * Faktor_Y)
                                'ToolbarItems, deren Images am IpaqVGA abgeändert werden (um sie wie am Hermes in doppelter Auflösung darzustellen) wieder auf IpaqDA-Bilddarstellungsgrösse zurücksetzen, denn sonst geht bei grossen Bildern die Toolbar über den Screen raus! (Hermes angeblich nur bis 50% skalieren können...)
                                'Nur bei Geräten Bilder ändern, welche Hardware mässig nicht SCHNELLER geworden sind (EP30 nur eine Leistungsklasse besser als iPaq DA, aber 100% höhere Auflösung!)
                                Select Case Gerätetyp
                                Case mögliche_Gerätetypen.EP30_VGA, mögliche_Gerätetypen.EP30_QVGA
                                    If Not .ImageDefaultVGA Is Nothing Then .ImageDefault = .ImageDefaultVGA
                                End Select
                            End With
                        Next
                    End With
                End If

                ' ZoomFactor is set to the X factor itself rather than multiplied with the
                ' previous zoom, so running this twice gives the same value.
                If Not Title_skaliert AndAlso TypeOf ctrl Is Resco.Controls.RichTextBox.RichTextBox Then
                    Title_skaliert = True
                    CType(ctrl, Resco.Controls.RichTextBox.RichTextBox).ZoomFactor = Faktor_X
                    'Problem mit RichTextBox ist, dass die Styles in der Form beim Zoomen auf Standard zurückgesetzt werden, wenn das das Control auf die Form gezogen wird. 
                    'Ab Laufzeit hingegen bleiben die gesetzten Formate erhalten...
                End If

                ' Only the check box square is enlarged; the control's own size and position come
                ' from the anchor step above.
                If Not Title_skaliert AndAlso TypeOf ctrl Is TouchRadioButton Then
                    Title_skaliert = True
                    With CType(ctrl, TouchRadioButton)
                        .CheckBoxSize = New Size(.CheckBoxSize.Width * Faktor_X, .CheckBoxSize.Height * Faktor_Y)
                    End With
                End If

                ' The inner text box font is taken from the NumericUpDown's own font, which the
                ' font step above already multiplied by Faktor_Y. Dividing by Faktor_Y takes that
                ' factor out again, e.g. 8 pt at factor 2 and DPI factor 1 became 16 pt and yields
                ' 8 pt here.
                If Not Title_skaliert AndAlso TypeOf ctrl Is Resco.Controls.NumericUpDown.NumericUpDown Then
                    Title_skaliert = True
                    If Font_Scaling = True Then  'Aufpassen, dass die Schriften nicht zu gross werden, sonst auf Zeilen-Darstellung in der Ribbon - Toolbar achten!
                        For i As Integer = 0 To ctrl.Controls.Count - 1
                            If TypeOf ctrl.Controls(i) Is MideVo_Controls.Textbox_MideVo Then
                                ctrl.Controls(i).Font = New Font(ctrl.Font.Name, CSng((ctrl.Font.Size / Faktor_Y) * Skalierung_DPI_Faktor()), ctrl.Font.Style)
                            End If
                        Next
                    End If
                End If

                ' Only horizontal measures of the scrollbar buttons and thumb are scaled, all on
                ' the X axis.
                If Not Title_skaliert AndAlso TypeOf ctrl Is Resco.Controls.ScrollBar.HScrollBar Then
                    Title_skaliert = True
                    With CType(ctrl, Resco.Controls.ScrollBar.HScrollBar)
                        .LeftButtonWidth = .LeftButtonWidth * Faktor_X
                        .RightButtonWidth = .RightButtonWidth * Faktor_X
                        .MinimumThumbWidth = .MinimumThumbWidth * Faktor_X
                    End With
                End If

                ' Only vertical measures are scaled, on the Y axis. The step settings and colours
                ' below are applied to every vertical scrollbar reached here.
                If Not Title_skaliert AndAlso TypeOf ctrl Is Resco.Controls.ScrollBar.VScrollBar Then
                    Title_skaliert = True
                    With CType(ctrl, Resco.Controls.ScrollBar.VScrollBar)
                        .DownButtonHeight = .DownButtonHeight * Faktor_Y
                        .UpButtonHeight = .UpButtonHeight * Faktor_Y
                        .MinimumThumbHeight = .MinimumThumbHeight * Faktor_Y
                        'ScrollBar hat kein DesignModus mit Defaultwert 10, darum muss Designer_loaded-Methode überschrieben werden, denn dort legen wir die Default-Werte für Smallchange und Largechange auf 1 fest MideVoDev_93: Default value for SmallChange and LargeChange to 1
                        Try
                            ' A step of zero is replaced with 1. Errors while setting the steps
                            ' are ignored, so the colour styling below still runs.
                            If .LargeChange = 0 Then .LargeChange = 1
                            If .SmallChange = 0 Then .SmallChange = 1
                        Catch ex As Exception
                        End Try
                        'Direkt in der Skalierungs-Methode: den Default-MS- Color - Gradiant-Grau anstelle dem WinMO-MagendaBlau hinzukriegen:
                        Dim GradiantColor As Resco.Controls.ScrollBar.GradientColor = New Resco.Controls.ScrollBar.GradientColor(System.Drawing.Color.LightGray, System.Drawing.Color.Gray, Resco.Controls.ScrollBar.FillDirection.TopToBottom)
                        ' The down button and the thumb each get the grey gradient only when they
                        ' exist, and the thumb's grip turns dim grey. The up button is not
                        ' recoloured here.
                        If Not (.DownButton Is Nothing) Then .DownButton.GradientColor = GradiantColor
                        If Not (.Thumb Is Nothing) Then .Thumb.GradientColor = GradiantColor : .Thumb.GripColor = System.Drawing.Color.DimGray
                    End With
                End If
                ' Only the width of the moving marquee block is scaled; the bar's size comes from
                ' the anchor step.
                If Not Title_skaliert AndAlso TypeOf ctrl Is MideVo_Controls.ProgressBar_MideVo Then
                    Title_skaliert = True
                    With CType(ctrl, MideVo_Controls.ProgressBar_MideVo)
                        .MarqueeWidth = .MarqueeWidth * Faktor_X
                    End With
                End If

                ' Layouts and key rectangles are scaled only when the keyboard does not correct
                ' itself for VGA. Afterwards, the control size is divided by the factors, which
                ' reverses the multiplication done earlier: 240×80 at factor 2 became 480×160 at a
                ' top-left anchor and returns to 240×80.
                If Not Title_skaliert AndAlso TypeOf ctrl Is Resco.Controls.Keyboard.CustomKeyboard Then
                    Title_skaliert = True
                    With CType(ctrl, Resco.Controls.Keyboard.CustomKeyboard)
                        If .AutoCorrectForVgaDevice = False Then 'Die folgenden Eigenschaften schaltet man auf False,  Dann muss man die skalieren. 
                            For i As Integer = 0 To .KeyboardLayouts.Count - 1
                                'Key Areas On The Keyboard
                                .KeyboardLayouts(i).Width = .KeyboardLayouts(i).Width * Faktor_X
                                .KeyboardLayouts(i).Height = .KeyboardLayouts(i).Height * Faktor_Y
                                For j As Integer = 0 To .KeyboardLayouts(i).KeyDescriptors.Count - 1
                                    With .KeyboardLayouts(i).KeyDescriptors(j)
                                        ' Each key rectangle is scaled per axis and cast to
                                        ' Integer, e.g. (5, 5, 30, 20) at factor 1.33 becomes (7,
                                        ' 7, 40, 27).
                                        .Bounds = New Rectangle(CType(.Bounds.X * Faktor_X, Integer), CType(.Bounds.Y * Faktor_Y, Integer), CType(.Bounds.Width * Faktor_X, Integer), CType(.Bounds.Height * Faktor_Y, Integer))
                                        If Font_Scaling = True Then
                                            .Font = New Font(.Font.Name, CType(.Font.Size * Faktor_Y * Skalierung_DPI_Faktor(), Single), .Font.Style)
                                        End If
                                    End With
                                Next
                            Next
                            'Größe korrigieren
                            ctrl.Size = New Size(ctrl.Size.Width / Faktor_X, ctrl.Size.Height / Faktor_Y)
                        End If
                    End With
                End If

                ' Any control handled above, panels included, leaves the Try here. Only unhandled
                ' controls go on to the TabControl check.
                If Title_skaliert = True Then Exit Try

                ' Only the focused font of each tab item is scaled, and only when Font_Scaling is
                ' on. Other tab item fonts are not changed here.
                If TypeOf ctrl Is Resco.Controls.CommonControls.TabControl Then
                    Title_skaliert = True
                    If Font_Scaling = True Then
                        Dim tn As Resco.Controls.CommonControls.TabControl = CType(ctrl, Resco.Controls.CommonControls.TabControl)
                        For i As Integer = 0 To tn.TabPages.Count - 1
                            With tn.TabPages(i).TabItem
                                .FocusedFont = New Font(.FocusedFont.Name, CSng(.FocusedFont.Size * Faktor_Y * Skalierung_DPI_Faktor()), .FocusedFont.Style)
                            End With
                        Next
                    End If
                    'Die restlichen Tabsheets müssen einzeln skaliert werden, denn sie sind optisch NICHT in der Form enthalten!
                End If

            Else
                ' A form already in _skalierte_Forms returns at once through Exit Sub, which skips
                ' even the child loop, so a form that was scaled before is not scaled twice. Forms
                ' are not multiplied by the factors; instead they are made to fill the screen.
                Dim frm As Form = CType(ctrl, Form)
                If _skalierte_Forms.Contains(frm) Then Exit Sub
                _skalierte_Forms.Add(frm)
                frm.WindowState = FormWindowState.Normal
                frm.Size = New Size(Bildschirm_width(), Bildschirm_height())
                frm.StartPosition = FormStartPosition.Manual : frm.Location = New Point(0, 0) ' at 0,0 as on the device (Mono places a form of WindowsDefaultLocation after its Load, 22 px further down and right for each window)
                ' Every form passed through here gets the same Name and Text.
                frm.Name = "NorbeTia"
                frm.Text = "NorbeTia"
                ' This runs before the child loop below, so at this point the form's children have
                ' not been scaled in this call.
                Controls_Design_anpassen(ctrl)
            End If

        Catch ex As Exception
            ' Any other failure is swallowed and only breaks into an attached debugger. In every
            ' case, the children below are still visited.
            If Debugger.IsAttached Then Debugger.Break()
        End Try

        ' Children are scaled after their parent, with the same resolved factors. Children of a
        ' form therefore go through the non-form path.
        For i As Integer = 0 To ctrl.Controls.Count - 1
            If TypeOf ctrl.Controls.Item(i) Is ctrlLibelle_mit_Werten Then Continue For 'skaliert sich selber, resizing unten!
            Skalieren(ctrl.Controls.Item(i), Faktor_X, Faktor_Y)
        Next

        If TypeOf ctrl Is UserControl Then 'Nur bei UserControls Anchor-Designdaten erneut laden, da sonst die Platzierung auf den UserControls durchskaliert und damit verfälscht wird
            ' For a UserControl this runs after its children were scaled, whereas for a form it
            ' runs before.
            Controls_Design_anpassen(ctrl)
        End If

    End Sub
#End Region



End Class
