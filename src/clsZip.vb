' Packs a single file into a zip archive and extracts entries from one, using the SharpZipLib
' stream classes and a CRC-32 routine of its own. The constructor builds the CRC lookup table that
' GetFileCrc32 depends on. CompressFile uses that checksum to set the entry's Crc, and
' DeCompressFile uses it to check each extracted file against its entry. Errors are shown in
' message boxes and turned into a False result instead of reaching the caller.
Imports System.IO
Imports ICSharpCode.SharpZipLib.GZip
Imports ICSharpCode.SharpZipLib.Checksums
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Math

Public Class clsZip
    'implements:-
    '   1) Crc32 checking algorithm

    'size of byte buffer used in compression
    Private Const intBuffer As Integer = 131072 ' 128KB
    ''' <summary>
    ''' Holds 257 slots because ReDim takes the upper bound; indices 0 to 255 are filled and read.
    ''' </summary>
    Private crc32Table As Integer()

    Public Sub New()
        TableHashInitialize()
    End Sub

    'realize compression of source file into *.zip file. 
    'Compress level default is 9 - max. possible compression level.
    Public Function CompressFile(ByVal strSourceFile As String, ByVal strDestiantionFile As String, Optional ByVal CompressLevel As Byte = 9) As Boolean
        Dim ZipStream As ZipOutputStream = Nothing
        Dim ZipEntry As ZipEntry = Nothing
        Dim SourceStream As FileStream = Nothing
        Dim Buff() As Byte
        Dim Cnt As Integer
        Dim ZipFileName As String
        Try
            If Not File.Exists(strSourceFile) Then
                MyMsgBox(cDecisionIco.EXCLAMATION, "Decompress archive", "No found source file!")
                Return False
            End If
            ' Any existing destination is deleted and recreated, so the archive always holds just
            ' this one entry.
            If File.Exists(strDestiantionFile) Then
                File.Delete(strDestiantionFile)
            End If

            ZipStream = New ZipOutputStream(File.Create(strDestiantionFile))
            ' CompressLevel is a Byte, so only values above 9 need clamping; 0 to 9 pass through
            ' unchanged.
            If CompressLevel > 9 Then CompressLevel = 9
            ZipStream.SetLevel(CompressLevel)

            ReDim Buff(intBuffer)
            Dim aFName As String() = Split(strSourceFile, "\")
            ZipFileName = aFName(aFName.Length - 1)

            SourceStream = File.OpenRead(strSourceFile)
            ' This replaces the 128KB buffer with one the size of the whole file plus one byte
            ' (ReDim takes the upper bound) for small files; larger files are copied in 128KB
            ' reads.
            ReDim Buff(CInt(Min(SourceStream.Length, intBuffer)))

            ZipEntry = New ZipEntry(ZipFileName)
            ZipEntry.DateTime = Date.Now

            ' Computing the CRC reads the source to its end, so Position must be reset to 0 before
            ' copying or the entry would receive no data.
            ZipEntry.Crc = GetFileCrc32(SourceStream)
            ZipStream.PutNextEntry(ZipEntry)

            SourceStream.Position = 0
            ' Cnt starts at 1 only to enter the loop; the last Read returns 0, and the final Write
            ' of zero bytes adds nothing.
            Cnt = 1
            Do While Cnt > 0
                Cnt = SourceStream.Read(Buff, 0, Buff.Length)
                ZipStream.Write(Buff, 0, Cnt)
            Loop

            SourceStream.Close()
            Return True
        Catch ex As Exception
            MyMsgBox(cDecisionIco.EXCLAMATION, "Decompress archive", "Error: " & ex.ToString)
            Return False
        Finally
            ' The archive is complete only once ZipStream is closed here, which also happens after
            ' an early Return or an exception.
            If ZipStream IsNot Nothing Then ZipStream.Close()
            If SourceStream IsNot Nothing Then SourceStream.Close()
        End Try
    End Function

    'realize decompression of source file *.zip.
    Public Function DeCompressFile(ByVal strZipFile As String, ByVal strDestiantionFolder As String, Optional ByVal strFileExtract As String = "", Optional ByVal ProgressShow As Boolean = True) As Boolean
        ' Extracts every entry, or, when strFileExtract is given, only the first entry whose file
        ' name without folders matches it. Returns False on any error, on a CRC mismatch, or when
        ' no entry matches; only that last case gives no message.
        Dim ZipInputStream As ZipInputStream = Nothing
        Dim ZipEntry As ZipEntry = Nothing
        Dim ReadStream As FileStream = Nothing
        Dim Buff() As Byte
        Dim Cnt, ProgressCnt As Integer, CntCompress As Long, FLen As Long, ProgressValue As Integer
        Dim fi As System.IO.FileInfo = Nothing
        Dim objProgress As mDecisionWindow = Nothing
        Dim MultiplyKoeff As Single = 1
        ProgressCnt = 0
        CntCompress = 0
        FLen = 0
        ProgressValue = 0
        Try
            If Not File.Exists(strZipFile) Then
                MyMsgBox(cDecisionIco.EXCLAMATION, "Decompress archive", "No found source file!")
                Return False
            End If
            ' The extension test is case-insensitive, so .ZIP is accepted.
            If LCase(Path.GetExtension(strZipFile)) <> ".zip" Then
                MyMsgBox(cDecisionIco.EXCLAMATION, "Decompress archive", "Not ZIP file!")
                Return False
            End If

            'compute length (size) of *.zip file
            If ProgressShow Then
                fi = New FileInfo(strZipFile)
                FLen = fi.Length
                objProgress = New mDecisionWindow(cDecisionWindow.PROGRESS, cDecisionIco.SANDGLASS, "Decompress archive", "Decompressing files - progress", _
                                                  False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                ' The bar starts at 1 with a maximum of 102, and progress is estimated from
                ' compressed bytes against the archive's length.
                objProgress.ProgressMax = 102 : objProgress.Show() : objProgress.Refresh()
                objProgress.ProgressValue += 1
            End If

            If Not Directory.Exists(strDestiantionFolder) Then
                Directory.CreateDirectory(strDestiantionFolder)
            End If

            ZipInputStream = New ZipInputStream(New FileStream(strZipFile, FileMode.Open, FileAccess.Read))
            ZipEntry = ZipInputStream.GetNextEntry

            ReDim Buff(intBuffer)

            Do Until ZipEntry Is Nothing
                If strFileExtract.Length > 0 Then
                    ' Non-matching entries are skipped. Running out of entries leaves through Exit
                    ' Try, which runs the Finally and returns the default False.
                    Do While ZipEntry IsNot Nothing AndAlso strFileExtract <> Path.GetFileName(ZipEntry.Name)
                        ZipEntry = ZipInputStream.GetNextEntry()
                    Loop
                    If ZipEntry Is Nothing Then Exit Try
                End If

                ' A rejected name throws, so extraction stops at that entry and files written
                ' earlier stay on disk.
                If Not IsEntryInsideFolder(ZipEntry.Name) Then
                    Throw New IOException("Invalid entry path in archive: " & ZipEntry.Name)
                End If

                ' Directory entries only create their folder. File entries get their parent folder
                ' created and are written through a new FileStream that replaces any existing
                ' file.
                If ZipEntry.IsDirectory Then
                    'check sub folder in current source zip folder
                    Directory.CreateDirectory(strDestiantionFolder & "\" & ZipEntry.Name)
                Else
                    'compute % scale for progress bar 
                    If ProgressShow Then MultiplyKoeff = CSng(Round(ZipEntry.CompressedSize / ZipEntry.Size, 2))

                    If Not Directory.Exists(strDestiantionFolder & "\" & Path.GetDirectoryName(ZipEntry.Name)) Then
                        Directory.CreateDirectory(strDestiantionFolder & "\" & Path.GetDirectoryName(ZipEntry.Name))
                    End If
                    ReadStream = New FileStream(strDestiantionFolder & "\" & ZipEntry.Name, FileMode.Create, FileAccess.ReadWrite)

                    Cnt = ZipInputStream.Read(Buff, 0, Buff.Length)

                    Do While Cnt > 0 'read source file (entry in zip archive *.zip)
                        If ProgressShow Then
                            ' Each decompressed chunk is scaled by the entry's compression ratio
                            ' to approximate the compressed bytes consumed. With CompressedSize
                            ' 250 and Size 1000 the factor is 0.25, so a 100000-byte chunk counts
                            ' as 25000, which in a 50000-byte archive gives 50 percent.
                            ProgressCnt = CInt(Cnt * MultiplyKoeff)
                            CntCompress = CntCompress + ProgressCnt
                            ProgressValue = CInt((CntCompress / FLen) * 100)

                            ' The bar only moves forward. When the estimate passes the maximum,
                            ' the maximum is raised by one before the value is set.
                            If ProgressValue > objProgress.ProgressValue Then
                                'if me.ProgressValue > .ProgressMax then increase max value
                                If ProgressValue > objProgress.ProgressMax Then objProgress.ProgressMax += 1
                                objProgress.ProgressValue = ProgressValue
                            End If
                        End If

                        ReadStream.Write(Buff, 0, Cnt)
                        Cnt = ZipInputStream.Read(Buff, 0, Buff.Length)
                    Loop

                    ' A stored Crc of 0 skips the check, and an empty file also yields 0 here.
                    ' ReadWrite access lets GetFileCrc32 reread the written file from position 0.
                    If ZipEntry.Crc <> 0 AndAlso ZipEntry.Crc <> GetFileCrc32(ReadStream) Then
                        MyMsgBox(cDecisionIco.EXCLAMATION, "Decompress archive", "Wrong CRC sum: " & vbCrLf & ReadStream.Name.ToString)
                        Return False
                    End If
                    ReadStream.Close()

                    ' In single-file mode the first match ends the loop, so later entries with the
                    ' same file name are not extracted.
                    If strFileExtract.Length > 0 Then Exit Do
                End If
                ZipEntry = ZipInputStream.GetNextEntry()
            Loop
            Return True
        Catch ex As Exception
            MyMsgBox(cDecisionIco.EXCLAMATION, "Decompress archive", "Error: " & ex.ToString)
            Return False
        Finally
            If ZipInputStream IsNot Nothing Then ZipInputStream.Close() : ZipInputStream = Nothing
            If ReadStream IsNot Nothing Then ReadStream.Close() : ReadStream = Nothing
            If objProgress IsNot Nothing Then objProgress.Close() : objProgress.Dispose()
            ZipEntry = Nothing
            fi = Nothing
            Buff = Nothing
        End Try
    End Function

    'entry name must be relative and must not leave the destination folder
    Private Function IsEntryInsideFolder(ByVal entryName As String) As Boolean
        ' Forward slashes and backslashes are treated alike. Names that start with a separator,
        ' contain any colon, are rooted or have a .. segment (spaces trimmed) are rejected, so
        ' dir/../x fails while dir/x passes.
        If entryName Is Nothing Then Return False
        Dim name As String = entryName.Replace("/"c, "\"c)
        If name.StartsWith("\") OrElse name.IndexOf(":"c) >= 0 OrElse Path.IsPathRooted(name) Then Return False
        For Each part As String In name.Split("\"c)
            If part.Trim() = ".." Then Return False
        Next
        Return True
    End Function

    'realize computation of Crc32 sum in file
    Private Function GetFileCrc32(ByRef stream As FileStream) As Long
        ' Reads the whole stream from position 0 and leaves it at the end, so callers that read on
        ' must reset Position.
        Dim CrcBuffer(intBuffer - 1) As Byte 'buffer with file info
        ' For an empty stream the loop is skipped, and Not turns -1 into 0.
        Dim Crc32Res As Long = -1 '0xFFFFFFFF value 

        Dim Cnt As Long
        stream.Position = 0
        Cnt = stream.Read(CrcBuffer, 0, intBuffer)
        Do While Cnt > 0
            Dim i, Indx As Integer
            For i = 0 To Cnt - 1
                ' For each byte, the low byte of the running value XORed with the data byte picks
                ' a table entry, and the value shifts right 8 bits. Clearing the low byte first
                ' makes the division exact, and the 24-bit mask drops sign bits that a negative
                ' table entry left in the Long.
                Indx = ((Crc32Res And &HFF) Xor CrcBuffer(i)) 'Index on Crc32 hash table
                Crc32Res = ((Crc32Res And &HFFFFFF00) \ &H100) And &HFFFFFF 'remove negative sign	
                Crc32Res = Crc32Res Xor crc32Table(Indx)
            Next
            Cnt = stream.Read(CrcBuffer, 0, intBuffer)
        Loop
        'remove 0xFFFFFFFF value
        Crc32Res = Not (Crc32Res)

        ' The working value is a 32-bit pattern held as a sign-extended Long, so after Not it can
        ' be negative. Adding 2^32 maps it into 0 to 4294967295, the unsigned checksum.
        If Crc32Res < 0 Then Crc32Res += &H100000000L 'avoid negative sign
        Return Crc32Res
    End Function

    'initialize/fill Crc32 hash table;  
    'c_Crc32Polynomial value is defined in CRC-32 standard.
    Private Sub TableHashInitialize()
        ' As an Integer literal this value is negative; only its bit pattern matters for the Xor.
        Dim c_Crc32Polynomial As Integer = &HEDB88320
        Dim i As Integer
        ReDim crc32Table(256)
        For h As Short = 0 To 255
            i = h
            ' Eight single-bit right shifts per byte, XORing in the polynomial whenever the bit
            ' shifted out was 1. Because \ 2 keeps the sign of a negative Integer, bit 0 is
            ' cleared for an exact division and the top bit is masked off to get an unsigned
            ' shift: &HEDB88320 becomes &H76DC4190.
            For Bit As Short = 8 To 1 Step -1
                If CBool(i And 1) Then
                    i = ((i And &HFFFFFFFE) \ 2) And &H7FFFFFFF
                    i = i Xor c_Crc32Polynomial
                Else
                    i = ((i And &HFFFFFFFE) \ 2) And &H7FFFFFFF
                End If
            Next
            crc32Table(h) = i
        Next
    End Sub

End Class
