' Loads ten colour settings from an INI source and shows each one as the back colour of a button:
' five for the GST group and five for the DES group. Each setting is fetched through Lese_INI_Wert
' as "R,G,B" text with a built-in default. It is then split into three parts and turned into a
' Color, and any value that cannot be parsed becomes white. The two groups run the same loop and
' differ only in key prefix and target buttons.
Imports OpenNETCF.Desktop.Communication
Imports System.IO.Compression
Imports Janus.Windows.GridEX

Imports GSMessagebox
Imports Janus.Windows.Common
Imports Janus.Windows.Ribbon
Imports Nini.Config
Imports Janus.Windows.GridEX.EditControls

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each loop pass uses i twice, first to pick the key and default and then to pick the button,
    ''' so keys 1 to 5 map to buttons 1 to 5 in the same order.
    ''' </summary>
    Private Sub Lese_GEOINT_INI_Farben(ByVal INI As IniConfigSource)
        Dim tmpReadValue As String
        Dim tmpColors() As String
        Dim tmpColorVal As Color

        'GST:
        For i As Integer = 1 To 5 Step 1
            tmpReadValue = String.Empty
            Select Case i
                Case 1
                    ' The default text is built from the named colour's channels, so for Green it
                    ' is "0,128,0" and for Orange "255,165,0".
                    tmpReadValue = Lese_INI_Wert(INI, "GST_Farbe1", Color.Green.R & "," & Color.Green.G & "," & Color.Green.B, False)
                Case 2
                    tmpReadValue = Lese_INI_Wert(INI, "GST_Farbe2", Color.Orange.R & "," & Color.Orange.G & "," & Color.Orange.B, False)
                Case 3
                    tmpReadValue = Lese_INI_Wert(INI, "GST_Farbe3", Color.Red.R & "," & Color.Red.G & "," & Color.Red.B, False)
                Case 4
                    tmpReadValue = Lese_INI_Wert(INI, "GST_Farbe4", Color.White.R & "," & Color.White.G & "," & Color.White.B, False)
                Case 5
                    tmpReadValue = Lese_INI_Wert(INI, "GST_Farbe5", Color.White.R & "," & Color.White.G & "," & Color.White.B, False)
            End Select

            ' Microsoft.VisualBasic Split returns a single empty element for an empty string, so
            ' an empty value fails the length check below and becomes white.
            tmpColors = Split(tmpReadValue, ",")
            ' Only exactly three parts are accepted: "0,128" or "0,128,0,255" both fall back to
            ' white rather than being padded or cut.
            If tmpColors.Length = 3 Then
                Try
                    ' CInt throws on text such as "abc", and Color.FromArgb throws when a channel
                    ' lies outside 0 to 255, as in "300,0,0"; both cases land in the Catch and
                    ' give white.
                    tmpColorVal = Color.FromArgb(CInt(tmpColors(0)), CInt(tmpColors(1)), CInt(tmpColors(2)))
                Catch ex As Exception
                    tmpColorVal = Color.White
                End Try
            Else
                tmpColorVal = Color.White
            End If

            Select Case i
                Case 1
                    cmdGST_Farbe_1.BackColor = tmpColorVal
                Case 2
                    cmdGST_Farbe_2.BackColor = tmpColorVal
                Case 3
                    cmdGST_Farbe_3.BackColor = tmpColorVal
                Case 4
                    cmdGST_Farbe_4.BackColor = tmpColorVal
                Case 5
                    cmdGST_Farbe_5.BackColor = tmpColorVal
            End Select

        Next

        'DES:
        For i As Integer = 1 To 5 Step 1
            ' Declared inside the loop, but every branch below assigns it before use, so no colour
            ' carries over from the previous pass.
            Dim tmpColor As Color
            tmpReadValue = String.Empty
            Select Case i
                Case 1
                    tmpReadValue = Lese_INI_Wert(INI, "DES_Farbe1", Color.Green.R & "," & Color.Green.G & "," & Color.Green.B, False)
                Case 2
                    tmpReadValue = Lese_INI_Wert(INI, "DES_Farbe2", Color.Orange.R & "," & Color.Orange.G & "," & Color.Orange.B, False)
                Case 3
                    tmpReadValue = Lese_INI_Wert(INI, "DES_Farbe3", Color.Red.R & "," & Color.Red.G & "," & Color.Red.B, False)
                Case 4
                    tmpReadValue = Lese_INI_Wert(INI, "DES_Farbe4", Color.White.R & "," & Color.White.G & "," & Color.White.B, False)
                Case 5

                    tmpReadValue = Lese_INI_Wert(INI, "DES_Farbe5", Color.White.R & "," & Color.White.G & "," & Color.White.B, False)
            End Select

            ' Parsed by the same rules as the GST loop: three comma-separated integers from 0 to
            ' 255, otherwise white.
            tmpColors = Split(tmpReadValue, ",")
            If tmpColors.Length = 3 Then
                Try
                    tmpColor = Color.FromArgb(CInt(tmpColors(0)), CInt(tmpColors(1)), CInt(tmpColors(2)))
                Catch ex As Exception
                    tmpColor = Color.White
                End Try
            Else
                tmpColor = Color.White
            End If

            Select Case i
                Case 1
                    cmdDES_Farbe_1.BackColor = tmpColor
                Case 2
                    cmdDES_Farbe_2.BackColor = tmpColor
                Case 3
                    cmdDES_Farbe_3.BackColor = tmpColor
                Case 4
                    cmdDES_Farbe_4.BackColor = tmpColor
                Case 5
                    cmdDES_Farbe_5.BackColor = tmpColor
            End Select
        Next

    End Sub

End Class
