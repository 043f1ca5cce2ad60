''' <summary>
''' Wraps one file path and answers questions about the file on disk: whether the path is well
''' formed and exists, its size, name parts, attributes and timestamps, and its CRC-32 and MD5
''' checksums. Almost every member first calls IsExist, which runs IsCorrect, so a malformed or
''' missing path gets a default value (0, "", -1 or DateTime.MinValue) instead of an exception. The
''' two checksums are cached in fields and cleared whenever FileName is set. Because this is a
''' Structure, a cached checksum lives only in the copy that computed it.
''' </summary>
Public Structure TFile
    Private mFileName As String
    Private mCrc As Integer
    Private mMD5 As String

    Sub New(ByVal pFileName As String)
        mFileName = pFileName
        mCrc = 0
        mMD5 = ""
    End Sub

    Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal Value As String)
            mFileName = Value
            ' Clears both cached checksums so a new path is never given the old file's values.
            mCrc = 0
            mMD5 = ""
        End Set
    End Property

    Function IsCorrect() As Boolean
        Dim mTempStr As String

        If Not New TPath(mFileName).IsCorrect() Then Return False

        ' Keeps the last path segment with its leading backslash: for "C:\a\b.txt" (length 10,
        ' last "\" at 4) this is the last 6 characters, "\b.txt". With no backslash, LastIndexOf
        ' gives -1 and the whole string is kept.
        mTempStr = Strings.Right(mFileName, mFileName.Length - mFileName.LastIndexOf("\"))
        mTempStr.Replace("\", "")
        ' The name counts as correct only if its last segment has a dot, so "C:\a\readme" fails.
        If mTempStr.IndexOf(".") = -1 Then Return False

        Return True
    End Function

    Function IsExist() As Boolean
        If Not IsCorrect() Then Return False
        Try
            Dim fInfo As New System.IO.FileInfo(mFileName)
            If fInfo.Exists Then
                Return True
            Else
                Return False
            End If
        Catch Ex As Exception
            Return False
        End Try
    End Function

    Property Attributes() As System.IO.FileAttributes
        Get
            If Me.IsExist Then
                Dim mInfo As New System.IO.FileInfo(mFileName)
                Return mInfo.Attributes
            End If
        End Get
        Set(ByVal Value As System.IO.FileAttributes)
            If Me.IsExist Then
                Dim mInfo As New System.IO.FileInfo(mFileName)
                mInfo.Attributes = Value
            End If
        End Set
    End Property

    Function GetCrc32() As Integer
        If Not IsExist() Then Return 0
        ' Zero means nothing is cached, so a file whose CRC comes out as 0 is read again on each
        ' call.
        If mCrc <> 0 Then Return mCrc

        Dim n As Integer
        Dim mPolynomial, mRecord As Integer, mCrcTable(0 To 256) As Integer, mBuffer() As Byte
        mPolynomial = &HEDB88320

        ' Builds the 256-entry lookup table for the reflected, table-driven CRC-32, one byte value
        ' per entry, eight bit steps each.
        For i = 0 To 255
            mRecord = i
            For j = 8 To 1 Step -1
                If (mRecord And 1) Then
                    ' Shifts right by one as if unsigned: the low bit is cleared so the division
                    ' is exact, and the sign bit is masked off. For &HFFFFFFFE (-2), -2 \ 2 = -1,
                    ' and masking gives &H7FFFFFFF.
                    mRecord = (mRecord And &HFFFFFFFE) \ 2 And &H7FFFFFFF
                    mRecord = mRecord Xor mPolynomial
                Else
                    mRecord = (mRecord And &HFFFFFFFE) \ 2 And &H7FFFFFFF
                End If
            Next
            mCrcTable(i) = mRecord
        Next

        Dim iStream As New System.IO.FileStream(mFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read, 8192)
        Dim mFileReadCount As Integer
        Dim mCheckSum As Integer = -1
        ReDim mBuffer(1024)
        mFileReadCount = iStream.Read(mBuffer, 0, 1024)
        While (mFileReadCount > 0)
            For i = 0 To mFileReadCount - 1
                ' Picks the table entry from the low byte of the register XORed with the next file
                ' byte.
                n = (mCheckSum And &HFF) Xor mBuffer(i)
                mCheckSum = ((mCheckSum And &HFFFFFF00) \ &H100) And &HFFFFFF
                mCheckSum = mCheckSum Xor mCrcTable(n)
            Next
            mFileReadCount = iStream.Read(mBuffer, 0, 1024)
        End While
        iStream.Close()
        mCrc = Not (mCheckSum)
        Return mCrc
    End Function

    Function GetMD5() As String
        If Not IsExist() Then Return ""
        ' An empty file yields "" rather than a digest.
        If Length = 0 Then Return ""
        ' Returns the cached digest without reading the file again.
        If mMD5 <> "" Then Return mMD5

        Dim iStream As System.IO.FileStream = Nothing

        Try
            Dim s(CInt(Length - 1)) As Byte
            ' Opened for reading only, as GetCrc32 does, so a read-only file or one that another
            ' reader holds open is hashed too.
            iStream = New System.IO.FileStream(mFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
            Dim md5hash As New System.Security.Cryptography.MD5CryptoServiceProvider()
            Dim mHash() As Byte = md5hash.ComputeHash(iStream)
            mMD5 = ""
            For i As Integer = 0 To mHash.Length - 1
                ' Hex writes no leading zero, so bytes 0 to 15 are padded: 10 becomes "0A", giving
                ' 32 uppercase characters in all.
                If mHash(i) > 15 Then
                    mMD5 = mMD5 & Hex(mHash(i))
                Else
                    mMD5 = mMD5 & "0" & Hex(mHash(i))
                End If
            Next
            iStream.Close()
            Return mMD5
        Catch Ex As Exception
            ' On any failure the stream is closed, the cache stays empty and "" is returned.
            If iStream IsNot Nothing Then iStream.Close()
            mMD5 = ""
            Return ""
        End Try
    End Function

    ReadOnly Property Length() As Long
        Get
            If Me.IsExist Then
                Return New System.IO.FileInfo(mFileName).Length
            Else
                ' A missing or malformed path gives -1, which keeps it apart from a real empty
                ' file (0).
                Return -1
            End If
        End Get
    End Property

    ReadOnly Property FileExt() As String
        Get
            If Me.IsExist Then
                Dim mInfo As New System.IO.FileInfo(mFileName)
                Return mInfo.Extension
            End If
            Return ""
        End Get
    End Property

    ReadOnly Property FileTitle() As String
        Get
            If Me.IsExist Then
                Return New System.IO.FileInfo(mFileName).Name
            End If
            Return ""
        End Get
    End Property

    ReadOnly Property FilePath() As String
        Get
            If Me.IsExist Then
                Return New System.IO.FileInfo(mFileName).DirectoryName
            End If
            Return ""
        End Get
    End Property

    Property CreatedDate() As Date
        Get
            If Me.IsExist Then
                Dim mInfo As New System.IO.FileInfo(mFileName)
                Return mInfo.CreationTime
            End If
            Return DateTime.MinValue
        End Get
        Set(ByVal Value As Date)
            ' Unlike the getter, there is no existence check here, so any exception from FileInfo
            ' reaches the caller.
            Dim mInfo As New System.IO.FileInfo(mFileName)
            mInfo.CreationTime = Value
        End Set
    End Property

    Property ModifiedDate() As Date
        Get
            If Me.IsExist Then
                Dim mInfo As New System.IO.FileInfo(mFileName)
                Return mInfo.LastWriteTime
            End If
            Return DateTime.MinValue
        End Get
        Set(ByVal Value As Date)
            Dim mInfo As New System.IO.FileInfo(mFileName)
            mInfo.LastWriteTime = Value
        End Set
    End Property

End Structure
