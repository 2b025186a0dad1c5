' Crops a bitmap file to its non-white content plus a white margin. CutImageWhitePart scans the
' image from each side in turn, top, left, bottom and right, using IsNotWhite to find the content
' bounds. Each later scan narrows its range using the bounds already found, so the order of the
' four scans matters. Cut then copies the padded rectangle onto a new white canvas.
Imports System.Security.Cryptography

''' <summary>
''' Finds the content bounds with IsNotWhite, then crops with a margin scaled by WhiteBarRate
''' percent of the content width.
''' </summary>
Module CutEdges

    ''' <summary>
    ''' Returns whatever Cut returns, which is Nothing when the padded start falls at or beyond the
    ''' image size. On an all-white image the bounds stay at 0, 0, Width and Height, so the whole
    ''' image is kept.
    ''' </summary>
    Public Function CutImageWhitePart(ByVal FilePath As String, ByVal WhiteBarRate As Integer)
        Dim cropped_top As Integer = 0


        Dim b As New Bitmap(IO.Path.GetFullPath(FilePath)) '打开图片

        Dim cropped_left, cropped_right, cropped_bottom As Integer
        cropped_left = 0
        cropped_right = b.Width
        cropped_bottom = b.Height

        Dim iArea, iWidth As Integer

        Dim flag As Boolean
        Dim i, j As Integer
        Dim c As Color

        ' Top edge is the first row with any pixel that IsNotWhite accepts; it stays 0 when no row
        ' has one.
        For i = 0 To b.Height - 1
            flag = False
            For j = 0 To b.Width - 1
                c = b.GetPixel(j, i)
                If IsNotWhite(c) Then
                    cropped_top = i
                    flag = True
                    Exit For
                End If
            Next
            If flag Then Exit For
        Next


        ' Rows above cropped_top hold no content, so the left scan starts at cropped_top.
        For j = 0 To b.Width - 1
            flag = False
            For i = cropped_top To b.Height - 1
                c = b.GetPixel(j, i)
                If IsNotWhite(c) Then
                    cropped_left = j
                    flag = True
                    Exit For
                End If
            Next
            If flag Then Exit For
        Next

        ' Columns left of cropped_left hold no content, so the bottom scan skips them.
        For i = b.Height - 1 To 0 Step -1
            flag = False
            For j = cropped_left To b.Width - 1
                c = b.GetPixel(j, i)
                If IsNotWhite(c) Then
                    cropped_bottom = i
                    flag = True
                    Exit For
                End If
            Next
            If flag Then Exit For
        Next


        ' Rows below cropped_bottom hold no content, so the right scan stops there.
        For j = b.Width - 1 To 0 Step -1
            flag = False
            For i = 0 To cropped_bottom
                c = b.GetPixel(j, i)
                If IsNotWhite(c) Then
                    cropped_right = j
                    flag = True
                    Exit For
                End If
            Next
            If flag Then Exit For
        Next

        ' Right minus left leaves out the last content column. With left 10 and right 109, the
        ' width is 99. At a rate of 10, 99*10/100 = 9.9 rounds to a margin of 10. The crop then
        ' starts at 0 and is 119 wide. The vertical margin also uses this width-based value.
        iWidth = cropped_right - cropped_left

        iArea = Convert.ToInt32(iWidth * WhiteBarRate / 100)
        Return Cut(b, cropped_left - iArea, cropped_top - iArea, cropped_right - cropped_left + 2 * iArea, cropped_bottom - cropped_top + 2 * iArea)

    End Function

    Function Cut(ByVal b As Bitmap, ByVal StartX As Integer, ByVal StartY As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer) As Bitmap
        If b Is Nothing Then
            Return Nothing
        End If
        Dim w As Integer = b.Width
        Dim h As Integer = b.Height

        ' Negative starts pass this check and are handled by the white fill.
        If StartX >= w Or StartY >= h Then
            Return Nothing
        End If

        ' This clips a margin that runs past the right or bottom edge. With w = 200, StartX = 100
        ' and iWidth = 150, the width becomes 100.
        If StartX + iWidth > w Then
            iWidth = w - StartX
        End If
        If StartY + iHeight > h Then
            iHeight = h - StartY
        End If

        ' The output is always 24-bit RGB, so any alpha channel is dropped; it starts white, so a
        ' margin reaching past the left or top edge stays white.
        Dim bmpOut As New Bitmap(iWidth, iHeight, Imaging.PixelFormat.Format24bppRgb)
        Dim g As Graphics = Graphics.FromImage(bmpOut)
        g.Clear(Color.White)
        g.DrawImage(b, New Rectangle(0, 0, iWidth, iHeight), New Rectangle(StartX, StartY, iWidth, iHeight), GraphicsUnit.Pixel)
        g.Dispose()

        Return bmpOut
    End Function

    ''' <summary>
    ''' Any channel below 245 counts as content. For example, (250, 250, 240) is not white. Alpha is
    ''' not checked.
    ''' </summary>
    Public Function IsNotWhite(ByVal c As Color) As Boolean
        If c.R < 245 Or c.G < 245 Or c.B < 245 Then
            IsNotWhite = True
        Else
            IsNotWhite = False
        End If
    End Function

End Module
