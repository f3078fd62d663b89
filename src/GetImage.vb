Imports System.IO
Imports System.Windows.Media.Imaging
Imports System.Drawing.Imaging
''' <summary>
''' Lets the user pick an image file and returns it as bytes, shrunk to at most 200 pixels wide and
''' saved again in its own format. The file-type list is built from the installed image encoders.
''' The chosen file is decoded twice from one stream: first to read its width and format, then to
''' load the scaled copy. The function returns Nothing if the user cancels or if any step fails,
''' after showing a message box for the failure.
''' </summary>
Module GetImage
    Public Function OpenImageFile() As Byte()
        'Opens the normal Open File Dialog box for when the user wants to select an image file
        Dim strPath As String
        Dim dlg As New Microsoft.Win32.OpenFileDialog
        Dim info As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders
        Dim strDelimiter As String = ""
        Dim strDescription As String = ""
        Dim strExtensions As String = ""
        Dim strAllExtensions As String = ""
        Dim D As Integer = 0
        Dim strFilters(50) As String
        For Each c As ImageCodecInfo In info
            strDescription = c.CodecName.Substring(8).Replace("Codec", "Files").Trim
            strExtensions = c.FilenameExtension.ToLower
            D += 1
            ' Slot 0 is never filled because D is raised before each store, so filters run from 1
            ' to D.
            strFilters(D) = strDescription & " (" & strExtensions & ")" & "|" & strExtensions
            strAllExtensions &= strExtensions & ";"
        Next
        For n As Integer = 1 To D
            dlg.Filter &= strDelimiter & strFilters(n)
            strDelimiter = "|"
        Next
        dlg.Filter &= "|All Image Files (" & strAllExtensions & ")|" & strAllExtensions
        dlg.Filter &= "|All Files (*.*)|*.*"
        ' FilterIndex counts from 1, so D + 1 selects the "All Image Files" entry after the D
        ' encoder entries; with 5 encoders it is 6.
        dlg.FilterIndex = D + 1
        If dlg.ShowDialog = True Then
            strPath = dlg.FileName
            Dim myStream As New System.IO.FileStream(strPath, FileMode.Open, FileAccess.Read)
            Dim memoryStream As New MemoryStream
            Dim binaryReader As New BinaryReader(memoryStream)
            Try
                Dim bmpDecoder As BitmapDecoder = BitmapDecoder.Create(myStream, BitmapCreateOptions.None, BitmapCacheOption.None)
                Dim bmpWidth As Integer = bmpDecoder.Frames(0).PixelWidth
                Dim containerFormat As Guid = bmpDecoder.CodecInfo.ContainerFormat
                ' The decoder has already read the stream, so it is rewound before BitmapImage
                ' reads it again.
                myStream.Position = 0
                Dim bmpImageInfo As New BitmapImage
                bmpImageInfo.BeginInit()
                If bmpWidth > 200 Then
                    ' Only the width is set, so the height scales to match; an 800x600 image loads
                    ' as 200x150.
                    bmpImageInfo.DecodePixelWidth = 200
                End If
                bmpImageInfo.CacheOption = BitmapCacheOption.None
                bmpImageInfo.StreamSource = myStream
                bmpImageInfo.EndInit()
                ' The same container format is used again, so the bytes keep the source file's
                ' format.
                Dim bmpEncoder As BitmapEncoder = BitmapEncoder.Create(containerFormat)
                bmpEncoder.Frames.Add(BitmapFrame.Create(bmpImageInfo))
                bmpEncoder.Save(memoryStream)
                ' Save leaves the position at the end, so it is rewound before the bytes are read.
                memoryStream.Position = 0
                Return binaryReader.ReadBytes(CType(memoryStream.Length, Integer))
            Catch ex As Exception
                ' This compares the exact type, so exceptions derived from NotSupportedException
                ' get the general message.
                If ex.GetType = GetType(NotSupportedException) Then
                    MsgBox("The file you tried to open is not a valid image file. Please try again.", MsgBoxStyle.Critical, "Invalid Image File")
                Else
                    MsgBox("The following error has occurred:" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Error")
                End If
            Finally
                memoryStream.Close()
                binaryReader.Close()
                myStream.Close()
            End Try
        End If
        Return Nothing
    End Function
End Module
