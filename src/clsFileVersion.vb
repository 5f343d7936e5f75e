' Reads a managed executable's bytes directly to pull the four assembly version numbers out of the
' metadata Assembly table, without loading the file. getVersion walks from fixed header positions
' to the metadata root and then into the "#~" stream. There it reads the heap-size flags and the
' per-table row counts, and adds up the byte size of each table in order until the start of table
' 0x20 is known. The coded-index helpers and the two getBit overloads only feed those size
' calculations. Results come back through shared fields, so a caller reads MajorVersion and the
' others, or ErrorMessage, after getVersion returns and before the next call overwrites them.
Option Strict On
Option Explicit On
Imports System.IO


''' <summary>
''' Holds no instance state; every member is shared, so one set of result fields serves all callers.
''' </summary>
Public NotInheritable Class clsFileVersion
   ' ******************************************************
   ' * Function getVersion(fileName)
   ' * get the file version of a file using the Meta-Data
   ' * Version 5.05.2007
   ' ******************************************************
   Public Shared ErrorMessage As String
   ''' <summary>
   ''' The four version fields hold the last successful result, or -1 after a failed call; each is
   ''' built from two little-endian bytes, so a successful value lies between 0 and 65535.
   ''' </summary>
   Public Shared MajorVersion As Integer
   Public Shared MinorVersion As Integer
   Public Shared BuildNumber As Integer
   Public Shared RevisionNumber As Integer

   ' ********************************************
   ' * getFileVersion(fileName as string) as bool
   ' ********************************************
   Public Shared Function getVersion(ByVal fileName As String) As Boolean
      ' buffer holds at most 8 bytes per read; every multi-byte value below is assembled
      ' little-endian by shifting, e.g. bytes 34 12 become &H1234 = 4660.
      Dim buffer(7) As Byte
      Dim bitMask As Byte
      Dim fStream As FileStream = Nothing
      Dim returnVal As Boolean
      Dim metaStreamAddress, tmpVal, versionLength, cliHeaderAddress, tildeAddress As Integer
      Dim tildeStreamOffset, guidHeapOffset, numberOfMetaStreams, tildeStreamAddress As Integer
      Dim tableValidBits As ULong
      ' Column 0 of tableRows is the row count of metadata table N and column 1 is the width in
      ' bytes (2 or 4) of a plain index into that table; tableOffsets uses column 0 for the file
      ' position where table N starts and column 1 for that table's total size in bytes.
      Dim tableRows(63, 1) As Integer
      Dim numberOfStreams As Integer
      ' Widths of heap indexes taken from the HeapSizes bits: element 0 is the string heap, 1 the
      ' GUID heap, 2 the blob heap; element 3 is filled from bit 3 but not referenced below.
      Dim numberOfHeapSizes(3) As Integer
      Dim tableOffsets(63, 1) As Integer

      ' Cleared first so a successful call doesn't report a message left over from an earlier
      ' call.
      ErrorMessage = ""

      ' Both guards set all four versions to -1 before returning False, so a rejected call never
      ' leaves numbers that look like a result.
      If fileName.Equals("") Then
         ErrorMessage = "FileName is empty!"
         MajorVersion = -1
         MinorVersion = -1
         BuildNumber = -1
         RevisionNumber = -1
         Return False
      End If

      If (File.Exists(fileName) = False) Then
         ErrorMessage = "File don't exists [" & fileName & "]"
         MajorVersion = -1
         MinorVersion = -1
         BuildNumber = -1
         RevisionNumber = -1
         Return False
      End If

      Try

         ' Opened read-only; the Finally block closes it on every path that reaches this point.
         fStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
         ' ********************************
         ' * Now get the FileVersion
         ' *   file version in the resource table (should be the .Net file version)

         ' *********************************
         ' * Get number of Streams in Meta-Data to unterscheede WinCE from PocketPC
         ' * find "MV" + 0x147 - 149

         fStream.Position = 148
         ' The two-byte value read here is used only as a byte distance added to 152 in the
         ' positions computed below.
         fStream.Read(buffer, 0, 2)
         numberOfStreams = (CInt(buffer(1)) << 8 Or buffer(0))

         ' *********************************
         ' * Iterate to rsrc table and PtrToResourceTable and read Table
         ' *   find needed Address in rsrc table
         ' *   go to PtrToResourceTable position and read
         ' *   VS_VERSION_INFO if fileversion is set
         fStream.Position = 360
         fStream.Read(buffer, 0, 4)
         cliHeaderAddress = CInt(buffer(3)) << 24 Or CInt(buffer(2)) << 16 Or CInt(buffer(1)) << 8 Or buffer(0)

         ' The positions 152 + numberOfStreams + 12 and + 20 depend on the count just read; with a
         ' count of 2 they are 166 and 174.
         fStream.Position = 152 + numberOfStreams + 3 * 4
         fStream.Read(buffer, 0, 4)
         tildeAddress = CInt(buffer(3)) << 24 Or CInt(buffer(2)) << 16 Or CInt(buffer(1)) << 8 Or buffer(0)

         fStream.Position = 152 + numberOfStreams + 5 * 4
         fStream.Read(buffer, 0, 4)
         guidHeapOffset = CInt(buffer(3)) << 24 Or CInt(buffer(2)) << 16 Or CInt(buffer(1)) << 8 Or buffer(0)

         ' Turns cliHeaderAddress into a file position by subtracting tildeAddress and adding
         ' guidHeapOffset, then reads the 4-byte value 8 bytes further on; with &H2008, &H2000 and
         ' &H200 the read happens at &H210.
         fStream.Position = cliHeaderAddress - tildeAddress + guidHeapOffset + 2 * 4
         fStream.Read(buffer, 0, 4)
         tmpVal = CInt(buffer(3)) << 24 Or CInt(buffer(2)) << 16 Or CInt(buffer(1)) << 8 Or buffer(0)

         ' The same subtract-and-add turns the value just read into metaStreamAddress, the file
         ' position of the metadata root; the length of the root's version string sits 12 bytes
         ' in.
         metaStreamAddress = tmpVal - tildeAddress + guidHeapOffset
         fStream.Position = metaStreamAddress + 3 * 4
         fStream.Read(buffer, 0, 4)
         versionLength = CInt(buffer(3)) << 24 Or CInt(buffer(2)) << 16 Or CInt(buffer(1)) << 8 Or buffer(0)

         ' *********************************
         ' * Read number of streams and the offset of the "#~"-Stream
         fStream.Position = metaStreamAddress + 18 + versionLength
         fStream.Read(buffer, 0, 2)
         numberOfMetaStreams = CInt(buffer(1)) << 8 Or buffer(0)
         ' The next 4 bytes are the offset of the first stream header's data, and that stream is
         ' taken to be "#~"; its file position is the root position plus this offset.
         fStream.Read(buffer, 0, 4)
         tildeStreamOffset = CInt(buffer(3)) << 24 Or CInt(buffer(2)) << 16 Or CInt(buffer(1)) << 8 Or buffer(0)
         tildeStreamAddress = metaStreamAddress + tildeStreamOffset

         ' *********************************
         ' * Read Meta-Data for "#~"-Stream
         ' * and go to number of tables
         fStream.Position = tildeStreamAddress + 4 + 2
         ' The HeapSizes byte sits 6 bytes into the "#~" stream, after 4 reserved bytes and the
         ' 1-byte major and minor versions.
         fStream.Read(buffer, 0, 1)
         bitMask = buffer(0)

         ' A set bit widens that heap's indexes to 4 bytes; e.g. bitMask &H05 gives strings 4,
         ' GUIDs 2, blobs 4.
         For loopCounter As Integer = 0 To numberOfHeapSizes.Length - 1
            If getBit(bitMask, loopCounter) = 1 Then
               numberOfHeapSizes(loopCounter) = 4
            Else
               numberOfHeapSizes(loopCounter) = 2
            End If
         Next

         ' now read tableValidBits and initialise tableRows
         fStream.Position = tildeStreamAddress + 8
         ' The 64-bit Valid mask at offset 8 marks which tables exist; bit N set means table N has
         ' a row count in the list after the 8-byte Sorted mask.
         fStream.Read(buffer, 0, 8)
         tableValidBits = CULng(CLng(buffer(7)) << 56 Or CLng(buffer(6)) << 48 Or CLng(buffer(5)) << 40 Or CLng(buffer(4)) << 32 Or CLng(buffer(3)) << 24 Or CLng(buffer(2)) << 16 Or CLng(buffer(1)) << 8 Or buffer(0))
         ' jump over "sorted" which is always 0x16003301fa000000
         fStream.Position += 8
         ' Row counts appear only for set bits and in ascending table order, so the loop walks all
         ' 64 bits and reads sequentially; absent tables keep 0 rows. A count above 65535 makes
         ' plain indexes into that table 4 bytes wide.
         For loopCounter As Integer = 0 To tableRows.GetLength(0) - 1
            If (getBit(tableValidBits, loopCounter) = 1) Then
               fStream.Read(buffer, 0, 4)
               tmpVal = CInt(buffer(3)) << 24 Or CInt(buffer(2)) << 16 Or CInt(buffer(1)) << 8 Or buffer(0)
               tableRows(loopCounter, 0) = tmpVal
               If tmpVal > UShort.MaxValue Then
                  tableRows(loopCounter, 1) = 4
               Else
                  tableRows(loopCounter, 1) = 2
               End If
            End If
         Next

         ' *************************************
         ' *** calculate the offset of the tables

         ' Module: 0x00
         ' this is easy: always 10 Bytes
         tableOffsets(0, 0) = CType(fStream.Position, Integer)
         ' The stream position after the last row count is where table 0 begins. A Module row has
         ' a 2-byte generation, a string index and three GUID indexes, so with 2-byte heaps it is
         ' 10 bytes.
         If tableRows(0, 0) > 0 Then
            tableOffsets(0, 1) = (2 + numberOfHeapSizes(0) + 3 * numberOfHeapSizes(1)) * tableRows(0, 0)
         End If

         ' TypeRef: 0x01
         ' calculate the size of the first table
         tableOffsets(1, 0) = tableOffsets(0, 0) + tableOffsets(0, 1)
         ' Each table's start is the previous start plus the previous total size, so one wrong
         ' size shifts every later table, Assembly included. A TypeRef row has a ResolutionScope
         ' coded index and two string indexes; the coded width is chosen from the tag bits in the
         ' first byte of the first row.
         If tableRows(1, 0) > 0 Then
            fStream.Position = tableOffsets(1, 0)
            fStream.Read(buffer, 0, 1)
            tableOffsets(1, 1) = (ResolutionScope(buffer(0), tableRows) + 2 * numberOfHeapSizes(0)) * tableRows(1, 0)
         End If

         ' TypeDef: 0x02
         ' calculate the size of the first table
         tableOffsets(2, 0) = tableOffsets(1, 0) + tableOffsets(1, 1)
         ' A TypeDef row has 4-byte flags, two string indexes, the Extends coded index, then plain
         ' indexes into Field and Method. The byte read at start + 4 + 2 × string width is the low
         ' byte of the first row's Extends column.
         If tableRows(2, 0) > 0 Then
            tableOffsets(2, 1) = 4 + 2 * numberOfHeapSizes(0)
            fStream.Position = tableOffsets(2, 0) + tableOffsets(2, 1)
            fStream.Read(buffer, 0, 1)
            tableOffsets(2, 1) += (TypeDefOrRef(buffer(0), tableRows) + tableRows(4, 1) + tableRows(6, 1))
            tableOffsets(2, 1) *= tableRows(2, 0)
         End If

         ' FieldPtr: 0x03
         ' calculate the size of the first table
         tableOffsets(3, 0) = tableOffsets(2, 0) + tableOffsets(2, 1)
         If tableRows(3, 0) > 0 Then
            tableOffsets(3, 1) *= tableRows(3, 0)
         End If

         ' Field: 0x04
         ' calculate the size of the first table
         tableOffsets(4, 0) = tableOffsets(3, 0) + tableOffsets(3, 1)
         ' A Field row has 2-byte flags, a name string index and a signature blob index.
         If tableRows(4, 0) > 0 Then
            tableOffsets(4, 1) = (2 + numberOfHeapSizes(0) + numberOfHeapSizes(2)) * tableRows(4, 0)
         End If

         ' MethodPtr: 0x05
         ' calculate the size of the first table
         tableOffsets(5, 0) = tableOffsets(4, 0) + tableOffsets(4, 1)
         If tableRows(5, 0) > 0 Then
            tableOffsets(5, 1) *= tableRows(5, 0)
         End If

         ' Method: 0x06
         ' calculate the size of the first table
         tableOffsets(6, 0) = tableOffsets(5, 0) + tableOffsets(5, 1)
         ' A Method row has a 4-byte RVA and two 2-byte flag fields, giving 8 bytes, then a name,
         ' a signature and an index into Param. The Param width must already be known, which is
         ' why every row count is read before any size is computed.
         If tableRows(6, 0) > 0 Then
            tableOffsets(6, 1) = (8 + numberOfHeapSizes(0) + numberOfHeapSizes(2) + tableRows(8, 1)) * tableRows(6, 0)
         End If

         ' ParamPtr: 0x07
         ' calculate the size of the first table
         tableOffsets(7, 0) = tableOffsets(6, 0) + tableOffsets(6, 1)
         If tableRows(7, 0) > 0 Then
            tableOffsets(7, 1) *= tableRows(7, 0)
         End If

         ' Param: 0x08
         ' calculate the size of the first table
         tableOffsets(8, 0) = tableOffsets(7, 0) + tableOffsets(7, 1)
         ' A Param row has 2-byte flags and a 2-byte sequence, then a name string index.
         If tableRows(8, 0) > 0 Then
            tableOffsets(8, 1) = (4 + numberOfHeapSizes(0)) * tableRows(8, 0)
         End If

         ' InterfaceImpl: 0x09
         ' calculate the size of the first table
         tableOffsets(9, 0) = tableOffsets(8, 0) + tableOffsets(8, 1)
         ' An InterfaceImpl row has a TypeDef index followed by a TypeDefOrRef coded index; that
         ' index's tag byte is read just past the first column.
         If tableRows(9, 0) > 0 Then
            ' table type def
            tableOffsets(9, 1) = tableRows(2, 1)
            ' table type def = Interface
            fStream.Position = tableOffsets(9, 0) + tableOffsets(9, 1)
            fStream.Read(buffer, 0, 1)
            tableOffsets(9, 1) += TypeDefOrRef(buffer(0), tableRows)
            tableOffsets(9, 1) *= tableRows(9, 0)
         End If

         ' MemberRef: 0x0a
         ' calculate the size of the first table
         tableOffsets(10, 0) = tableOffsets(9, 0) + tableOffsets(9, 1)
         ' A MemberRef row has a MemberRefParent coded index (3 tag bits), a name string index and
         ' a signature blob index; its tag byte is the table's first byte.
         If tableRows(10, 0) > 0 Then
            fStream.Position = tableOffsets(10, 0)
            fStream.Read(buffer, 0, 1)
            tableOffsets(10, 1) = (MemberRefParent(buffer(0), tableRows) + numberOfHeapSizes(0) + numberOfHeapSizes(2)) * tableRows(10, 0)
         End If

         ' Constant: 0x0b
         ' calculate the size of the first table
         tableOffsets(11, 0) = tableOffsets(10, 0) + tableOffsets(10, 1)
         ' A Constant row has a 1-byte type plus 1 padding byte, the HasConstant parent, then a
         ' value blob index.
         If tableRows(11, 0) > 0 Then
            tableOffsets(11, 1) = 1 + 1
            fStream.Position = tableOffsets(11, 0) + tableOffsets(11, 1)
            fStream.Read(buffer, 0, 1)
            tableOffsets(11, 1) += (HasConstant(buffer(0), tableRows) + numberOfHeapSizes(2))
            tableOffsets(11, 1) *= tableRows(11, 0)
         End If

         ' CustomAttribute : 0x0c
         ' calculate the size of the first table
         tableOffsets(12, 0) = tableOffsets(11, 0) + tableOffsets(11, 1)
         ' A CustomAttribute row has a HasCustomAttribute parent (5 tag bits), a
         ' CustomAttributeType (3 tag bits) and a value blob index. The second tag byte is read
         ' right after the width just found for the parent. The size is still 0 at this point, so
         ' the first += acts as an assignment.
         If tableRows(12, 0) > 0 Then
            fStream.Position = tableOffsets(12, 0)
            fStream.Read(buffer, 0, 1)

            tableOffsets(12, 1) += HasCustomAttribute(buffer(0), tableRows)

            fStream.Position = tableOffsets(12, 0) + tableOffsets(12, 1)
            fStream.Read(buffer, 0, 1)
            ' value is already referenced !
            tableOffsets(12, 1) += (CustomAttributeType(buffer(0), tableRows) + numberOfHeapSizes(2))
            tableOffsets(12, 1) *= tableRows(12, 0)
         End If

         ' FieldMarshal : 0x0D
         ' calculate the size of the first table
         tableOffsets(13, 0) = tableOffsets(12, 0) + tableOffsets(12, 1)
         ' A FieldMarshal row has a HasFieldMarshal parent and a native-type blob index.
         If tableRows(13, 0) > 0 Then
            fStream.Position = tableOffsets(13, 0)
            fStream.Read(buffer, 0, 1)
            tableOffsets(13, 1) = (HasFieldMarshal(buffer(0), tableRows) + numberOfHeapSizes(2)) * tableRows(13, 0)
         End If

         ' DeclSecurity: 0x0e
         ' calculate the size of the first table
         tableOffsets(14, 0) = tableOffsets(13, 0) + tableOffsets(13, 1)
         ' A DeclSecurity row has a 2-byte action, a HasDeclSecurity parent and a permission-set
         ' blob index.
         If tableRows(14, 0) > 0 Then
            tableOffsets(14, 1) = 1 + 1
            fStream.Position = tableOffsets(14, 0) + tableOffsets(14, 1)
            fStream.Read(buffer, 0, 1)
            tableOffsets(14, 1) += (HasDeclSecurity(buffer(0), tableRows) + numberOfHeapSizes(2))
            tableOffsets(14, 1) *= tableRows(14, 0)
         End If

         ' ClassLayout: 0x0f
         ' calculate the size of the first table
         tableOffsets(15, 0) = tableOffsets(14, 0) + tableOffsets(14, 1)
         ' A ClassLayout row has a 2-byte packing size and a 4-byte class size, then a TypeDef
         ' index.
         If tableRows(15, 0) > 0 Then
            tableOffsets(15, 1) = (6 + tableRows(2, 1)) * tableRows(15, 0)
         End If

         ' FieldLayout: 0x10
         ' calculate the size of the first table
         tableOffsets(16, 0) = tableOffsets(15, 0) + tableOffsets(15, 1)
         ' A FieldLayout row has a 4-byte offset and a Field index; FieldRVA below has the same
         ' shape with a 4-byte RVA.
         If tableRows(16, 0) > 0 Then
            tableOffsets(16, 1) = (4 + tableRows(4, 1)) * tableRows(16, 0)
         End If

         ' StandAloneSig: 0x11
         ' calculate the size of the first table
         tableOffsets(17, 0) = tableOffsets(16, 0) + tableOffsets(16, 1)
         ' StandAloneSig rows, like TypeSpec rows, are a single blob index each.
         If tableRows(17, 0) > 0 Then
            tableOffsets(17, 1) = numberOfHeapSizes(2) * tableRows(17, 0)
         End If

         ' EventMap: 0x12
         ' calculate the size of the first table
         tableOffsets(18, 0) = tableOffsets(17, 0) + tableOffsets(17, 1)
         ' An EventMap row has a TypeDef index and an Event index.
         If tableRows(18, 0) > 0 Then
            tableOffsets(18, 1) = (tableRows(2, 1) + tableRows(20, 1)) * tableRows(18, 0)
         End If

         ' EventPtr: 0x13
         ' calculate the size of the first table
         tableOffsets(19, 0) = tableOffsets(18, 0) + tableOffsets(18, 1)
         If tableRows(19, 0) > 0 Then
            tableOffsets(19, 1) *= tableRows(19, 0)
         End If

         ' Event: 0x14
         ' calculate the size of the first table
         tableOffsets(20, 0) = tableOffsets(19, 0) + tableOffsets(19, 1)
         ' An Event row has 2-byte flags and a name string, then the TypeDefOrRef event type,
         ' whose tag byte is read after those columns.
         If tableRows(20, 0) > 0 Then
            tableOffsets(20, 1) = 2 + numberOfHeapSizes(0)
            fStream.Position = tableOffsets(20, 0) + tableOffsets(20, 1)
            fStream.Read(buffer, 0, 1)
            tableOffsets(20, 1) += TypeDefOrRef(buffer(0), tableRows)
            tableOffsets(20, 1) *= tableRows(20, 0)
         End If

         ' PropertyMap: 0x15
         ' calculate the size of the first table
         tableOffsets(21, 0) = tableOffsets(20, 0) + tableOffsets(20, 1)
         If tableRows(21, 0) > 0 Then
            ' A PropertyMap row has a TypeDef index and a Property index.
            tableOffsets(21, 1) = (tableRows(2, 1) + tableRows(23, 1)) * tableRows(21, 0)
         End If

         ' PropertyPtr: 0x16
         ' calculate the size of the first table
         tableOffsets(22, 0) = tableOffsets(21, 0) + tableOffsets(21, 1)
         If tableRows(22, 0) > 0 Then
            tableOffsets(22, 1) *= tableRows(22, 0)
         End If

         ' Property: 0x17
         ' calculate the size of the first table
         tableOffsets(23, 0) = tableOffsets(22, 0) + tableOffsets(22, 1)
         If tableRows(23, 0) > 0 Then
            ' A Property row has 2-byte flags, a name string index and a type blob index.
            tableOffsets(23, 1) = (2 + numberOfHeapSizes(0) + numberOfHeapSizes(2)) * tableRows(23, 0)
         End If

         ' MethodSemantics: 0x18
         ' calculate the size of the first table
         tableOffsets(24, 0) = tableOffsets(23, 0) + tableOffsets(23, 1)
         If tableRows(24, 0) > 0 Then
            ' A MethodSemantics row has 2-byte semantics, a Method index, then the HasSemantics
            ' association (1 tag bit).
            tableOffsets(24, 1) = 2 + tableRows(6, 1)
            fStream.Position = tableOffsets(24, 0) + tableOffsets(24, 1)
            fStream.Read(buffer, 0, 1)
            tableOffsets(24, 1) += HasSemantics(buffer(0), tableRows)
            tableOffsets(24, 1) *= tableRows(24, 0)
         End If

         ' MethodImpl: 0x19
         ' calculate the size of the first table
         tableOffsets(25, 0) = tableOffsets(24, 0) + tableOffsets(24, 1)
         ' A MethodImpl row has a TypeDef index and two MethodDefOrRef coded indexes; the second
         ' tag byte is read only after the first index's width has been added.
         If tableRows(25, 0) > 0 Then
            ' table type def
            tableOffsets(25, 1) = tableRows(2, 1)
            ' table type def = Interface
            fStream.Position = tableOffsets(25, 0) + tableOffsets(25, 1)
            fStream.Read(buffer, 0, 1)
            tableOffsets(25, 1) += MethodDefOrRef(buffer(0), tableRows)
            fStream.Position = tableOffsets(25, 0) + tableOffsets(25, 1)
            fStream.Read(buffer, 0, 1)
            tableOffsets(25, 1) += MethodDefOrRef(buffer(0), tableRows)
            tableOffsets(25, 1) *= tableRows(25, 0)
         End If

         ' ModuleRef: 0x1a
         ' calculate the size of the first table
         tableOffsets(26, 0) = tableOffsets(25, 0) + tableOffsets(25, 1)
         If tableRows(26, 0) > 0 Then
            ' A ModuleRef row is a single name string index.
            tableOffsets(26, 1) = numberOfHeapSizes(0) * tableRows(26, 0)
         End If

         ' TypeSpec: 0x1b
         ' calculate the size of the first table
         tableOffsets(27, 0) = tableOffsets(26, 0) + tableOffsets(26, 1)
         If tableRows(27, 0) > 0 Then
            tableOffsets(27, 1) = numberOfHeapSizes(2) * tableRows(27, 0)
         End If

         ' ImplMap: 0x1c
         ' calculate the size of the first table
         tableOffsets(28, 0) = tableOffsets(27, 0) + tableOffsets(27, 1)
         If tableRows(28, 0) > 0 Then
            ' An ImplMap row has 2-byte flags, a MemberForwarded coded index, an import-name
            ' string index and a ModuleRef index.
            tableOffsets(28, 1) = 2
            fStream.Position = tableOffsets(28, 0) + tableOffsets(28, 1)
            fStream.Read(buffer, 0, 1)
            tableOffsets(28, 1) += (MemberForwarded(buffer(0), tableRows) + numberOfHeapSizes(0) + tableRows(26, 1))
            tableOffsets(28, 1) *= tableRows(28, 0)
         End If

         ' FieldRVA: 0x1d
         ' calculate the size of the first table
         tableOffsets(29, 0) = tableOffsets(28, 0) + tableOffsets(28, 1)
         If tableRows(29, 0) > 0 Then
            tableOffsets(29, 1) = (4 + tableRows(4, 1)) * tableRows(29, 0)
         End If

         ' ENCLog: 0x1e
         ' calculate the size of the first table
         tableOffsets(30, 0) = tableOffsets(29, 0) + tableOffsets(29, 1)
         If tableRows(30, 0) > 0 Then
            tableOffsets(30, 1) *= tableRows(30, 0)
         End If

         ' ENCMap: 0x1f
         ' calculate the size of the first table
         tableOffsets(31, 0) = tableOffsets(30, 0) + tableOffsets(30, 1)
         If tableRows(31, 0) > 0 Then
            tableOffsets(31, 1) *= tableRows(31, 0)
         End If

         ' Assembly: 0x20
         ' calculate the size of the first table
         tableOffsets(32, 0) = tableOffsets(31, 0) + tableOffsets(31, 1)
         If tableRows(32, 0) > 0 Then
            ' The Assembly table starts at the accumulated offset. The first row's 4-byte hash
            ' algorithm id is skipped, and the next four 2-byte values are Major, Minor, Build and
            ' Revision in that order. With no Assembly rows the version fields are left as they
            ' were and the call still returns True.
            fStream.Position = tableOffsets(32, 0) + 4
            fStream.Read(buffer, 0, 2)
            ' ******************************************
            ' * Get FileVersion
            ' ******************************************
            MajorVersion = CInt(buffer(1)) << 8 Or buffer(0)
            fStream.Read(buffer, 0, 2)
            MinorVersion = CInt(buffer(1)) << 8 Or buffer(0)
            fStream.Read(buffer, 0, 2)
            BuildNumber = CInt(buffer(1)) << 8 Or buffer(0)
            fStream.Read(buffer, 0, 2)
            RevisionNumber = CInt(buffer(1)) << 8 Or buffer(0)

            ' The row size is 16 fixed bytes (hash id, four version words, 4-byte flags), plus a
            ' public-key blob index and name and culture string indexes.
            tableOffsets(32, 1) = (16 + numberOfHeapSizes(2) + 2 * numberOfHeapSizes(0)) * tableRows(32, 0)
         End If

         ' Restliche Tabellen werden nicht benötigt.
         returnVal = True
      Catch e As Exception
         ' Any exception, e.g. a negative computed position, resets all four versions to -1 and
         ' returns False, with the exception's message in ErrorMessage.
         ErrorMessage = "Exception: " & e.Message
         MajorVersion = -1
         MinorVersion = -1
         BuildNumber = -1
         RevisionNumber = -1
         returnVal = False
      Finally
         ' close filestream
         If (fStream Is Nothing = False) Then
            ' Runs after both the normal and the exception path; fStream is Nothing only if the
            ' FileStream constructor threw.
            fStream.Close()
         End If
      End Try

      Return returnVal

   End Function

   ' ****
   ' * Coded Indizes

   Private Shared Function TypeDefOrRef(ByVal value As Integer, ByRef tRows(,) As Integer) As Integer
      ' TypeDefOrRef has 2 tag bits over TypeDef, TypeRef and TypeSpec; a 2-byte index then leaves
      ' 14 bits, so up to &H3FFF rows fit. E.g. tag byte &H09 And 3 = 1 selects TypeRef, and 20000
      ' rows > 16383 gives 4. Tag 3 matches no case, so the function returns the Integer default
      ' 0.
      Select Case value And &H3
         Case 0
            If tRows(2, 0) > &H3FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 1
            If tRows(1, 0) > &H3FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 2
            If tRows(27, 0) > &H3FFF Then
               Return 4
            Else
               Return 2
            End If
      End Select
   End Function

   Private Shared Function HasSemantics(ByVal value As Integer, ByRef tRows(,) As Integer) As Integer
      ' HasSemantics uses 1 tag bit, choosing Event or Property, so 2 bytes hold up to &H7FFF
      ' rows.
      Select Case value And &H1
         Case 0
            If tRows(20, 0) > &H7FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 1
            If tRows(23, 0) > &H7FFF Then
               Return 4
            Else
               Return 2
            End If
      End Select
   End Function

   Private Shared Function MethodDefOrRef(ByVal value As Integer, ByRef tRows(,) As Integer) As Integer
      ' MethodDefOrRef uses 1 tag bit to choose Method (table 6) or MemberRef (table 10); the
      ' 2-byte limit is &H7FFF.
      Select Case value And &H1
         Case 0
            If tRows(6, 0) > &H7FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 1
            If tRows(10, 0) > &H7FFF Then
               Return 4
            Else
               Return 2
            End If
      End Select
   End Function

   Private Shared Function MemberForwarded(ByVal value As Integer, ByRef tRows(,) As Integer) As Integer
      ' MemberForwarded uses 1 tag bit to choose Field (table 4) or Method (table 6), with the
      ' limit &H7FFF.
      Select Case value And &H1
         Case 0
            If tRows(4, 0) > &H7FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 1
            If tRows(6, 0) > &H7FFF Then
               Return 4
            Else
               Return 2
            End If
      End Select

   End Function

   Private Shared Function HasCustomAttribute(ByVal value As Integer, ByRef tRows(,) As Integer) As Integer
      ' HasCustomAttribute has 5 tag bits, leaving 11 for the row, so a table above &H7FF rows
      ' needs 4 bytes. Tags &H00 to &H12 map to tables from Method through table 40; e.g. byte
      ' &H2E And &H1F = &H0E selects Assembly (table 32). Tags above &H12 return 0.
      Select Case value And &H1F
         Case &H0
            If tRows(6, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &H1
            If tRows(4, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &H2
            If tRows(1, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &H3
            If tRows(2, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &H4
            If tRows(8, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &H5
            If tRows(9, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &H6
            If tRows(10, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &H7
            If tRows(0, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &H8
            If tRows(14, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &H9
            If tRows(23, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &HA
            If tRows(20, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &HB
            If tRows(17, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &HC
            If tRows(26, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &HD
            If tRows(27, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &HE
            If tRows(32, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &HF
            If tRows(35, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &H10
            If tRows(38, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &H11
            If tRows(39, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
         Case &H12
            If tRows(40, 0) > &H7FF Then
               Return 4
            Else
               Return 2
            End If
      End Select
   End Function

   Private Shared Function ResolutionScope(ByVal value As Integer, ByRef tRows(,) As Integer) As Integer
      ' ResolutionScope has 2 tag bits over Module, ModuleRef, table 35 and TypeRef, with the
      ' limit &H3FFF.
      Select Case value And &H3
         Case 0
            If tRows(0, 0) > &H3FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 1
            If tRows(26, 0) > &H3FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 2
            If tRows(35, 0) > &H3FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 3
            If tRows(1, 0) > &H3FFF Then
               Return 4
            Else
               Return 2
            End If
      End Select
   End Function

   Private Shared Function MemberRefParent(ByVal value As Integer, ByRef tRows(,) As Integer) As Integer
      ' MemberRefParent has 3 tag bits, so the limit is &H1FFF; tags 5 to 7 match no case and
      ' return 0.
      Select Case value And &H7
         Case 0
            If tRows(2, 0) > &H1FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 1
            If tRows(1, 0) > &H1FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 2
            If tRows(26, 0) > &H1FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 3
            If tRows(6, 0) > &H1FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 4
            If tRows(27, 0) > &H1FFF Then
               Return 4
            Else
               Return 2
            End If
      End Select
   End Function

   Private Shared Function HasConstant(ByVal value As Integer, ByRef tRows(,) As Integer) As Integer
      ' HasConstant has 2 tag bits over Field, Param and Property; tag 3 returns 0.
      Select Case value And &H3
         Case 0
            If tRows(4, 0) > &H3FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 1
            If tRows(8, 0) > &H3FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 2
            If tRows(23, 0) > &H3FFF Then
               Return 4
            Else
               Return 2
            End If
      End Select
   End Function

   Private Shared Function CustomAttributeType(ByVal value As Integer, ByRef tRows(,) As Integer) As Integer
      ' CustomAttributeType sizes only tags 2 (Method) and 3 (MemberRef) from row counts; every
      ' other tag reaches the final Return 2.
      Select Case value And &H7
         Case &H2
            If tRows(6, 0) > &H1FFF Then
               Return 4
            Else
               Return 2
            End If
         Case &H3
            If tRows(10, 0) > &H1FFF Then
               Return 4
            Else
               Return 2
            End If
      End Select
      Return 2
   End Function

   Private Shared Function HasFieldMarshal(ByVal value As Integer, ByRef tRows(,) As Integer) As Integer
      ' HasFieldMarshal uses 1 tag bit to choose Field or Param, with the limit &H7FFF.
      Select Case value And &H1
         Case &H0
            If tRows(4, 0) > &H7FFF Then
               Return 4
            Else
               Return 2
            End If
         Case &H1
            If tRows(8, 0) > &H7FFF Then
               Return 4
            Else
               Return 2
            End If
      End Select
   End Function

   Private Shared Function HasDeclSecurity(ByVal value As Integer, ByRef tRows(,) As Integer) As Integer
      ' HasDeclSecurity has 2 tag bits over TypeDef, Method and Assembly; tag 3 returns 0.
      Select Case value And &H3
         Case 0
            If tRows(2, 0) > &H3FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 1
            If tRows(6, 0) > &H3FFF Then
               Return 4
            Else
               Return 2
            End If
         Case 2
            If tRows(32, 0) > &H3FFF Then
               Return 4
            Else
               Return 2
            End If
      End Select
   End Function

   ' ####################################
   ' methods to handle bits
   ' ####################################
   ' * Returns Bit of bitNo
   ' *   0 or 1
   Private Shared Function getBit(ByVal value As ULong, ByVal bitNo As Integer) As Byte
      ' get bit
      Dim t As ULong
      ' Builds the mask 2^bitNo through Double; bitNo up to 63 works because powers of two are
      ' exact in Double and 2^63 fits a ULong. E.g. value &H21 with bitNo 5: the mask is 32, &H21
      ' And 32 = 32, so the result is 1.
      t = CULng(Math.Pow(2, bitNo))
      t = value And t
      If t = 0 Then Return 0
      Return 1
   End Function

   Private Shared Function getBit(ByVal value As Byte, ByVal bitNo As Integer) As Byte
      ' get bit
      Dim t As Byte
      ' The Byte overload reads the HeapSizes flags with bitNo 0 to 3; bitNo must stay at 7 or
      ' below, or CByte overflows on 256.
      t = CByte(Math.Pow(2, bitNo))
      t = CByte((value And t))
      If t = 0 Then Return 0
      Return 1
   End Function

End Class
