Imports System.IO
Public Module ctree

    Public Class RDBInterface
#Region "Ctree Structures"
        Dim udtAODBfile As New IFIL
        Dim udtAODBindex As New IIDX
        Dim udtAODBseg As New ISEG2

        ''' <summary>
        ''' Sequential layout and field order must match the native structure; reordering fields
        ''' breaks the native calls.
        ''' </summary>
        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
         Private Structure ISEG2
            Dim soffset As Short      'Offset into field (zero-based)
            Dim slength As Short      'Length of field (number of bytes)
            Dim segmode As Short      'Bitmapped switches to select key options
            Dim soffset2 As Short     'Offset into field of second half of segment
            Dim slength2 As Short     'Length of second half of segment (0=optional)
            Dim segmode2 As Short     'Segmode for second half of segment, if used
        End Structure

        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
        Private Structure IIDX
            Dim ikeylen As Short      'Length of key
            Dim ikeytyp As Short      'Type of key record (also special records)
            Dim ikeydup As Short      'Are duplicates allowed? 0=no, 1=yes
            Dim inulkey As Short      'Supress record adds for null keys? 0=no, 1=yes
            Dim iempchr As Short      'Space compress the key before adding? 0=no, 1=yes
            Dim inumseg As Short      'Number of segments numbered below
            Dim seg As Integer        'Pointer to segment structures
            Dim ridxnam As Integer            'Pointer to name of index
            Dim aidxnam As Integer            'Pointer to alternate name (for alternate seq)
            Dim altseq As Integer     'Pointer to alternate sequence for index
            Dim pvbyte As Integer             'Pointer to structure of private bytes
        End Structure

        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
         Private Structure DWORDKey
            Dim Bytes As Int32
        End Structure

        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
        Private Structure IFIL
            Dim pfilnam As String      'Ptr to null terminated char string for filename
            Dim dfilno As Short        'Assigned file number for data file
            Dim dreclen As Short       'Length of data record (maximum for var-length)
            Dim dxtdsiz As Short       'Size of data file extension
            Dim dfilmod As Short       'File mode for data (and for supporting temp files)
            Dim dnumidx As Short       'Number of index files attached to data file
            Dim ixtdsiz As Short       'Size of extensions for index files
            Dim ifilmod As Short       'Mode for index files
            Dim ix As Integer             'Pointer to index description array
            Dim rfstfld As String     'First field
            Dim rlstfld As String     'Last field
            Dim tfilno As Short         'Table file number
        End Structure
#End Region

#Region "C-Tree Declarations"
        Private Declare Function InitializeCtree Lib "CTREESTD.DLL" Alias "INTISAM" (ByVal buffers As Short, ByVal Files As Short, ByVal sectors As Short) As Short
        Private Declare Function OpenCtreeDB Lib "CTREESTD.DLL" Alias "OPNIFIL" (ByRef ifilptr As IFIL) As Short
        Private Declare Function UnInitialize Lib "CTREESTD.DLL" Alias "CLISAM" () As Short
        Private Declare Function CloseDB Lib "CTREESTD.DLL" Alias "CLIFIL" (ByRef ifilptr As IFIL) As Short
        Private Declare Function FirstInSet Lib "CTREESTD.DLL" Alias "FRSSET" (ByVal keyno As Short, ByRef target As DWORDKey, ByRef recptr As RecData, ByVal siglen As Short) As Short
        Private Declare Function FirstInSet Lib "CTREESTD.DLL" Alias "FRSSET" (ByVal keyno As Short, ByRef target As DWORDKey, ByRef recptr As Integer, ByVal siglen As Short) As Short
        ''' <summary>
        ''' A nonzero return ends the loop in Export.
        ''' </summary>
        Private Declare Function NextInSet Lib "CTREESTD.DLL" Alias "NXTSET" (ByVal keyno As Short, ByRef recptr As Integer) As Short
        Private Declare Function GetVariableRecLength Lib "CTREESTD.DLL" Alias "GETVLEN" (ByVal datno As Short) As Integer
        Private Declare Function ReadVariableLengthRec Lib "CTREESTD.DLL" Alias "REDVREC" (ByVal datno As Short, ByVal recptr As Integer, ByVal bufsiz As Integer) As Short
#End Region

        Private Structure RecData
            Dim Data As Byte()
        End Structure

        Private strIndexName As String


        Public Function DoExport(ByVal strAOPath As String, ByVal strDestPath As String, ByVal lngRecType As Integer) As Integer
            Dim intReturn As Short
            Dim lngCounter As Integer

            intReturn = InitializeCtree(6, 4, 4)
            ' This must run before OpenCtreeDB, which reads the structures it fills.
            Call InitObjects(strAOPath & "\ResourceDatabase")
            intReturn = OpenCtreeDB(udtAODBfile)
            ' On a failed open the library is shut down and 0 is returned, which Export itself
            ' never returns.
            If intReturn <> 0 Then
                intReturn = UnInitialize()
                Exit Function
            End If
            lngCounter = Export(strDestPath, lngRecType)
            CloseDB(udtAODBfile)
            UnInitialize()
            Return lngCounter
        End Function

        Public Function SplitImages(ByVal strInputFile As String, ByVal strOutputPath As String)
            Dim btArray As Byte(), intLength As Integer

            Dim fs As New FileStream(strInputFile, FileMode.Open)
            Dim br As BinaryReader = New BinaryReader(fs)
            While br.BaseStream.Position < br.BaseStream.Length
                ' Each entry is 4 skipped bytes, a 4-byte ident, a 4-byte payload length, then the
                ' payload.
                btArray = br.ReadBytes(4)
                Dim intIdent As Integer = br.ReadInt32
                intLength = br.ReadInt32
                Dim intCurPos As Integer = CInt(br.BaseStream.Position)
                btArray = br.ReadBytes(12)
                btArray = br.ReadBytes(6)


                ' Compares the 4 bytes at payload offset 18 with a fixed value to pick the
                ' extension; anything else is written as PNG.
                If br.ReadInt32 = 1179207242 Then
                    ' Steps back to payload offset 12, so intLength - 12 bytes are written: a length
                    ' of 5012 gives a 5000-byte file.
                    br.BaseStream.Seek(-10, SeekOrigin.Current)
                    ' The path is concatenated directly, so strOutputPath must end with a
                    ' separator.
                    Dim fsOut As New FileStream(strOutputPath & intIdent.ToString & ".jfif", FileMode.Create)
                    Dim bw As New BinaryWriter(fsOut)
                    bw.Write(br.ReadBytes(intLength - 12))
                    fsOut.Close()
                    bw.Close()
                Else
                    br.BaseStream.Seek(-10, SeekOrigin.Current)
                    Dim fsOut As New FileStream(strOutputPath & intIdent.ToString & ".png", FileMode.Create)
                    Dim bw As New BinaryWriter(fsOut)
                    bw.Write(br.ReadBytes(intLength - 12))
                    fsOut.Close()
                    bw.Close()
                End If
                ' Seeking from the payload start aligns the next entry however much was read.
                br.BaseStream.Seek(intCurPos + intLength, SeekOrigin.Begin)
            End While
            fs.Close()
            br.Close()
        End Function

        Private Sub RipMeshes(ByVal inputfile As String, ByVal outputfile As String)


            Dim intMatched As Integer
            Dim b As Byte, arr As Byte(), lngPercent As Integer

            Dim fs As New FileStream(inputfile, FileMode.Open)
            Dim br As BinaryReader = New BinaryReader(fs)

            Dim f As New FileStream(outputfile, FileMode.Create)
            Dim sw As New StreamWriter(f)
            While br.BaseStream.Position < br.BaseStream.Length
                If br.BaseStream.Position > 0 Then
                    Dim lngResult As Integer = CInt(Math.Round(((br.BaseStream.Position) / br.BaseStream.Length) * 100, 0))
                    If lngResult > lngPercent Then
                        ' Progress prints only at multiples of 10 and only when it rises.
                        If lngResult Mod 10 = 0 Then
                            lngPercent = lngResult
                            Console.WriteLine(lngPercent.ToString & "%")
                        End If
                    End If
                End If

                arr = br.ReadBytes(4)
                Dim BlobId As Integer = br.ReadInt32
                Dim len As Integer = br.ReadInt32
                Dim bytesread As Integer = CInt(br.BaseStream.Position)
                While br.BaseStream.Position < bytesread + len
                    b = br.ReadByte
                    ' Any byte outside the sequence resets the state, and a "T" is checked first,
                    ' so it restarts the match.
                    If b = &H54 Then ' "T"
                        intMatched = 1
                    ElseIf intMatched = 1 AndAlso b = &H69 Then ' "i"
                        intMatched = 2
                    ElseIf intMatched = 2 AndAlso b = &HF Then
                        intMatched = 3
                    ElseIf intMatched = 3 AndAlso b = 0 Then
                        ' After the match, 13 bytes are skipped and the next Int32 is taken as the
                        ' referenced ident.
                        arr = br.ReadBytes(13)
                        Dim ReferencedIdent As Integer = br.ReadInt32
                        sw.WriteLine(BlobId.ToString & "," & ReferencedIdent.ToString)

                        intMatched = 0
                    Else
                        intMatched = 0
                    End If
                End While
                ' The reads after a match can run past the record end, so this realigns to the
                ' next record.
                br.BaseStream.Seek(bytesread + len, SeekOrigin.Begin)
            End While
            sw.Close()
            br.Close()

            Console.WriteLine("Done!")
            ' Waits for Enter before returning.
            Console.ReadLine()
        End Sub

        Private Sub InitObjects(ByVal strDBPath As String)
            strIndexName = "ItemIdx"

            udtAODBseg.soffset = 0
            udtAODBseg.slength = 4
            udtAODBseg.segmode = 1
            udtAODBseg.soffset2 = 4
            udtAODBseg.slength2 = 4
            udtAODBseg.segmode2 = 1

            ' The 8-byte key is the two 4-byte segments: type at offset 0, then the value at
            ' offset 4. With duplicates off, each pair is unique.
            udtAODBindex.ikeylen = 8
            udtAODBindex.ikeytyp = 0
            udtAODBindex.ikeydup = 0
            udtAODBindex.inulkey = 0
            udtAODBindex.iempchr = 0
            udtAODBindex.inumseg = 2
            ' The native name is a null-terminated string of narrow characters.
            udtAODBindex.ridxnam = AddrOf(System.Text.Encoding.ASCII.GetBytes(strIndexName & Chr(0)))
            udtAODBindex.aidxnam = 0
            udtAODBindex.altseq = 0
            udtAODBindex.pvbyte = 0
            ' Passing a structure as Object pins a boxed copy, so all segment fields must be set
            ' before this call.
            udtAODBindex.seg = AddrOf(udtAODBseg)

            udtAODBfile.pfilnam = strDBPath
            udtAODBfile.dfilno = -1
            udtAODBfile.dreclen = 4
            udtAODBfile.dxtdsiz = 4096
            udtAODBfile.dfilmod = &HC7s
            udtAODBfile.dnumidx = 1
            udtAODBfile.ixtdsiz = 4096
            udtAODBfile.ifilmod = &H43s
            ' As above, the index fields must all be set before the copy is pinned.
            udtAODBfile.ix = AddrOf(udtAODBindex)
            udtAODBfile.rfstfld = "Type"
            udtAODBfile.rlstfld = "Blob"
            udtAODBfile.tfilno = 0

        End Sub

        Private Function AddrOf(ByRef objIn As Object) As Integer
            ' Pinning stops the collector from moving the object while native code holds its
            ' address. ToInt32 holds that address only in a 32-bit process.
            AddrOf = System.Runtime.InteropServices.GCHandle.Alloc(objIn, System.Runtime.InteropServices.GCHandleType.Pinned).AddrOfPinnedObject.ToInt32()
        End Function

        Private Function DecodeDataChunk(ByVal strIn As String)
            Dim lngPos As Long, lngRand As Long, strAccum As String

            lngRand = CLng(Mid(strIn, 5, 4))
            strAccum = Mid(strIn, 1, 24)
            For lngPos = 25 To Len(strIn)
                lngRand = lngRand * &H1012003
                lngRand = lngRand Mod &H4E512DC8FL
                strAccum = CStr(CLng(strAccum & Mid(strIn, CInt(lngPos), 1)) Xor lngRand)
            Next
        End Function
        Private Function SwapEndian(ByVal lngIn As Integer) As Integer
            Dim Bytes() As Byte
            Bytes = BitConverter.GetBytes(lngIn)

            If BitConverter.IsLittleEndian = True Then
                Array.Reverse(Bytes)
            End If
            Return BitConverter.ToInt32(Bytes, 0)
        End Function
        Private Function Export(ByVal strPath As String, ByVal lngRecType As Integer) As Integer
            Dim udtTarget As New DWORDKey
            Dim lngCounter As Integer
            Dim fs As New FileStream(strPath, FileMode.Create)
            Dim bw As BinaryWriter = New BinaryWriter(fs)
            ' Starting at 1 makes the result one more than the records visited, e.g. 3 records
            ' return 4, so any opened export returns at least 1.
            lngCounter = 1

            Dim intReclen As Integer, intCode As Short
            Dim fCount As Short = 0
            ' The key stores the record type big-endian, so on a little-endian host a type of 1 is
            ' searched as &H01000000.
            udtTarget.Bytes = SwapEndian(lngRecType)
            ' VB bounds are inclusive, so this buffer holds 1,000,001 bytes.
            Dim arr(1000000) As Byte
            Dim rptr As String = ""
            ' Index numbers follow the data file number, so the index is tfilno + 1. A significant
            ' length of 4 matches only the first key segment, the record type, so every record of
            ' that type is visited.
            ' Each buffer is pinned once for the whole export, and again only when a record
            ' longer than the buffer makes a larger one.
            Dim rptrAddr As Integer = AddrOf(rptr)
            Dim arrAddr As Integer = AddrOf(arr)
            fCount = FirstInSet(CShort(udtAODBfile.tfilno + 1), udtTarget, rptrAddr, 4)
            While (fCount = 0)
                intReclen = GetVariableRecLength(udtAODBfile.tfilno)
                If intReclen > arr.Length Then
                    ReDim arr(intReclen - 1)
                    arrAddr = AddrOf(arr)
                End If
                intCode = ReadVariableLengthRec(udtAODBfile.tfilno, arrAddr, intReclen)
                If intCode = 0 Then
                    ' A record is written only when its read returns 0; a failed read is skipped
                    ' but still counted.
                    bw.Write(arr, 0, intReclen)
                End If
                lngCounter += 1
                fCount = NextInSet(CShort(udtAODBfile.tfilno + 1), rptrAddr)
            End While
            bw.Close()
            Export = lngCounter
        End Function


    End Class

End Module
