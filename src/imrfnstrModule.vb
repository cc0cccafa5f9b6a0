' Helpers for Windows path strings, plus a few number and text formatters. Path parts are found by
' searching for the last "\" (with "/" counted as "\" in some helpers). Existence is tested
' through fnDir, which turns any exception from Dir into "", so "" always means "nothing found".
' fnCorrectDirNameOnly_woyen and fnPathExitingOnly walk up a path one part at a time until they
' reach a folder that exists. The number helpers write a double with "_" or "p" in place of the
' decimal point, and the text helpers remove or replace line breaks.
Option Strict Off
Option Explicit On 
Module imrfnstrModule
    Public Enum FNSAME
        OverWriteNo = -2
        ProcEnd = -1
        NotDefined = 0
        AskAlways = 1
        OverWriteYes = 2
    End Enum

    Public Enum isPicmemidFnDir
        PicmemidStart = 0
        FnImYes = -1
        FnImNo = -2
        DirYes = -3
        DirNo = -4
        PrtSc = -6
    End Enum

    Function fnDir(ByRef fn As String, ByVal vbvalue As Integer) As String
        Try
            ' Any exception from Dir, such as one caused by a malformed path, is caught, so
            ' callers only ever see a name or "".
            fnDir = Dir(fn, CType(vbvalue, FileAttribute))
        Catch e As Exception
            fnDir = ""
        End Try
    End Function

    ' =============================================================================
    Function fncheckthepath(ByRef fn As String) As Integer
        Dim L, K As Integer
        Dim fn_path, df As String
        ' Returns -1 when there is no file-name part (empty input or a trailing backslash), -2
        ' when the folder part is not found, and 0 otherwise. For "C:\a\b.txt", L=5 and K=5, so
        ' "C:\a" is checked.
        L = Len(fnOnly(fn))
        If L = 0 Then
            fncheckthepath = -1
            Exit Function
        End If
        K = Len(fn) - L
        fn_path = Left(fn, K)
        ' The trailing separator is removed so that Dir with vbDirectory matches the folder itself
        ' rather than its contents.
        If Right(fn_path, 1) = "\"c Then
            fn_path = Left(fn_path, K - 1)
        End If
        df = fnDir(fn_path, vbDirectory)
        If df = "" Then
            fncheckthepath = -2
        Else
            fncheckthepath = 0
        End If
    End Function
    Function fnCorrectDirNameOnly_woyen(ByRef fnorg As String) As String
        ' Gives "" for empty input or a root that cannot be reached. Otherwise it drops trailing
        ' parts until an existing folder remains. For "C:\a\b\c.txt" with only C:\a present, it
        ' tries "C:\a\b" and then stops at "C:\a".
        fnCorrectDirNameOnly_woyen = ""
        If fnorg = "" Then Return fnCorrectDirNameOnly_woyen

        If fnIstheDriveNameOK(fnorg) = False Then
            Exit Function
        End If
        Dim fn0 As String
        fn0 = fnorg
        Dim L As Integer
        L = Len(fn0)
        ' The loop also stops at three characters or fewer, so "C:\x" with no x folder ends as
        ' "C:" without a backslash.
        Do Until L <= 3
            If fnIsDirectory(fn0) = True Then
                Exit Do
            End If
            fn0 = fnDelAfterLastYen(fn0)
            L = Len(fn0)
        Loop
        fnCorrectDirNameOnly_woyen = fn0
    End Function

    Function fnIsDirectory(ByVal fndirpath As String) As Boolean
        Dim s, df As String
        Try
            ' With Normal, Dir matches files only; with vbDirectory, it matches files and folders.
            ' The same name from both searches means a file, and "" from the second search means
            ' nothing exists.
            s = Dir(fndirpath, FileAttribute.Normal)
            df = Dir(fndirpath, vbDirectory)
            If df = "" Then
                fnIsDirectory = False
                Exit Function
            End If
            If s = df Then
                fnIsDirectory = False
                Exit Function
            End If
            fnIsDirectory = True
        Catch e As Exception
            fnIsDirectory = False
        End Try
    End Function
    ' =============================================================================
    Function fnIsReadOnly(ByVal fn As String) As Boolean
        Dim attributes As System.IO.FileAttributes
        ' File.Exists is false for folders, so a folder always gives False here.
        If System.IO.File.Exists(fn) Then
            ' Get the file attributes for file, or directory.
            attributes = System.IO.File.GetAttributes(fn)
            If (attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                fnIsReadOnly = True
            Else
                fnIsReadOnly = False
            End If
        Else
            fnIsReadOnly = False
        End If
    End Function
    '  use fnOnly
    '   If you want to know the file name only use fn$ = fnOnly(fnwithPath$)
    ' =============================================================================
  
    ' =============================================================================
    Private Function fnDelAfterLastYen(ByRef fn As String) As String
        Dim L As Integer
        ' fn must contain a backslash, because L=0 would pass -1 to Left. Its caller keeps this
        ' true, because the drive or UNC check guarantees a "\" and the loop stops before the root
        ' is cut. For example, "C:\a\b" gives L=5 and "C:\a".
        L = InStrRev(fn, "\", -1, CompareMethod.Text)
        fnDelAfterLastYen = Left(fn, L - 1)
    End Function
    ' =============================================================================
    Private Function fnDelLastYen(ByRef fn As String) As String
        ' Only one trailing backslash is removed, so "C:\" becomes "C:" and "C:\\" becomes "C:\".
        If Right(fn, 1) = "\"c Then
            Dim L As Integer
            L = Len(fn)
            fnDelLastYen = Left(fn, L - 1)
        Else
            fnDelLastYen = fn
        End If
    End Function
    ''' <summary>
    ''' True only when fn begins with an existing drive root such as "X:\" or an existing UNC share.
    ''' Relative paths, and strings shorter than three characters such as "C:", give False.
    ''' </summary>
    Private Function fnIstheDriveNameOK(ByRef fn As String) As Boolean
        Dim TmpFn As String
        Dim Ff As FileAttribute
        Dim tmps As String
        Dim L As Integer
        L = Len(fn)
        If L < 3 Then
            fnIstheDriveNameOK = False
            Exit Function
        End If
        ' Characters 2 and 3 are checked, so "C:\..." takes the drive branch.
        TmpFn = Mid(fn, 2, 2)
        If TmpFn = ":\" Then
            Ff = vbDirectory
            TmpFn = Left(fn, 3)
            tmps = fnDir(TmpFn, Ff)
            If tmps = "" Then
                fnIstheDriveNameOK = False
                Exit Function
            End If
            fnIstheDriveNameOK = True
            Exit Function
        ElseIf Left(fn, 2) = "\\" Then
            ' For "\\srv\share\a" the two searches find positions 6 and 12, so "\\srv\share" is
            ' checked. With no backslash after the share name, the whole of fn is checked.
            L = InStr(3, fn, "\")
            L = InStr(L + 1, fn, "\"c)
            If L = 0 Then L = Len(fn) + 1
            tmps = Left(fn, L - 1)
            If System.IO.Directory.Exists(tmps) Then
                fnIstheDriveNameOK = True
            Else
                fnIstheDriveNameOK = False
            End If
            Exit Function
        End If
        fnIstheDriveNameOK = False
    End Function
    Function fnPathOnly(ByRef fn As String) As String
        Dim lynp As Integer
        Dim fdir, fdir0 As String
        Dim Rtn As String
        ' Only drive paths ("X:\..."), UNC paths ("\\...") and rooted "/..." paths are handled; anything
        ' else gives "".
        If InStr(fn, ":\") <> 2 And InStr(fn, "\\") <> 1 And Left(fn, 1) <> "/" Then
            fnPathOnly = ""
            Exit Function
        End If
        ' Troublesome part is the following one.
        ' must be checked with network.
        Rtn = Right(fn, 1)
        '-----first check the directory be checked-----
        If Rtn = "\" Then
            ' A path ending in a backslash is treated as a folder. "C:\" is kept whole so the root
            ' keeps its backslash, while "C:\a\" becomes "C:\a".
            lynp = Len(fn)
            If lynp = 3 Then
                fnPathOnly = fn
            Else
                fnPathOnly = Left(fn, Len(fn) - 1)
            End If
            '-----next check the file be checked-----
        Else
            fdir0 = fnDir(fn, vbDirectory)
            fdir = fnDir(fn, 0)
            ' Equal results mean fn is a file or does not exist at all (both ""), so the last part
            ' is cut. "C:\a\b.txt" gives "C:\a", and "C:\b.txt" gives "C:\". A different result
            ' means fn is an existing folder, so it is returned whole.
            If fdir0 = fdir Then
                ' Slashes are converted only for this search; the returned text keeps the original
                ' characters.
                lynp = InStrRev(Replace(fn, "/", "\"), "\")
                If lynp = 3 Then
                    fnPathOnly = Left(fn, lynp)
                Else
                    fnPathOnly = Left(fn, lynp - 1)
                End If
            Else
                fnPathOnly = fn
                Exit Function
            End If
        End If
    End Function
    Function fnPathExitingOnly(ByRef fn As String) As String
        Dim cnt As Integer
        Dim fn0, fdir, fdir1 As String
        fn0 = fn
        cnt = 0
        Do
            fn0 = fnPathOnly(fn0)
            If fn0 = "" Then
                fnPathExitingOnly = ""
                Exit Function
            End If
            fdir1 = fnDir(fn0, vbDirectory)
            fdir = fnDir(fn0, 0)
            ' Different results mean fn0 now names an existing folder.
            If fdir1 <> fdir Then
                Exit Do
            End If
            cnt = cnt + 1
            ' This cap is needed because fnPathOnly returns "C:\" unchanged, so the loop would
            ' otherwise never move past a root. After 101 passes the result is "".
            If cnt > 100 Then
                Exit Do
            End If
        Loop
        If cnt > 100 Then
            fnPathExitingOnly = ""
            Exit Function
        End If
        ' A drive root comes back as "C:" without the backslash; other results already have no
        ' trailing separator.
        If (Len(fn0) = 3) And (InStr(fn0, "\")) = 3 Then
            fn0 = Left(fn0, 2)
        End If
        fnPathExitingOnly = fn0
        Exit Function

    End Function
    ' =============================================================================
    Function fnOnly(ByRef pathfn As String) As String
        Dim lyn, lyn2 As Integer
        If pathfn <> "" Then
            ' Without a backslash or slash the whole string is returned; with a trailing one the
            ' result is "".
            lyn = InStrRev(Replace(pathfn, "/", "\"), "\", -1, CompareMethod.Text)
            ' For "C:\a\b.txt", lyn=5 and lyn2=5, giving "b.txt".
            lyn2 = Len(pathfn) - lyn
            fnOnly = Right(pathfn, lyn2)
        Else
            fnOnly = ""
        End If
    End Function
    ' =============================================================================
    Function fnExtension(ByRef fn As String) As String

        ' This program try to get the extention of the image file.

        Dim Filename, exten As String
        Dim lyn As Integer
        Filename = fnOnly(fn)
        If Filename = "" Then
            exten = ""
            fnExtension = exten
            Exit Function
        End If
        Dim ln As Integer

        ' The extension is returned without the dot, for example "photo.JPEG" gives "JPEG", which
        ' then becomes "JPG". The check below is case-sensitive, so "jpeg" is left as it is.
        lyn = InStrRev(Filename, ".", -1, CompareMethod.Text)
        ln = Len(Filename) - lyn
        ' No dot, or a dot as the last character, gives "". ".bashrc" gives "bashrc".
        If lyn = 0 Or ln < 1 Then
            fnExtension = ""
            Exit Function
        End If
        exten = Right(Filename, ln)
        If exten = "JPEG" Or exten = "JPE" Or exten = "JFIF" Then
            exten = "JPG"
        End If
        fnExtension = exten
    End Function
    ' =============================================================================
    Public Function fnDelExtension(ByRef fn As String) As String
        ' returns filename without its .extension
        ' returns filename as it is while extension does not exist
        Dim pos As Integer
        ' A dot before the last folder separator belongs to a folder name, so "C:\a.b\c" comes back
        ' unchanged.
        pos = InStrRev(fn, ".", -1, CompareMethod.Text)
        If pos <= InStrRev(Replace(fn, "/", "\"), "\") Then
            fnDelExtension = fn
        Else
            ' For "C:\a\b.txt", pos=7, which is past the "\" at 5, so the result is "C:\a\b".
            fnDelExtension = Left(fn, pos - 1)
        End If
    End Function
    Public Function fnYenYen2Yen(ByRef fn As String) As String
        Dim fnt As Integer
        Dim mn As Integer
        Dim tmp0, tmp1, tmp As String
        tmp = fn
        ' Each pass removes one backslash of the first "\\" pair, so longer runs shrink one step
        ' per pass: "\\\" becomes "\\" and then "\". A leading UNC "\\" also becomes "\". At most
        ' 101 pairs are removed.
        For mn = 0 To 100
            fnt = InStr(tmp, "\\", CompareMethod.Binary)
            If fnt = 0 Then
                Exit For
            End If
            ' For "C:\\a", fnt=3, tmp0="C:\" and tmp1="a", giving "C:\a".
            tmp1 = Right(tmp, Len(tmp) - fnt - 1)
            tmp0 = Left(tmp, fnt)
            tmp = tmp0 + tmp1
        Next mn
        fnYenYen2Yen = tmp
    End Function
    ' =============================================================================
    Function fn2bmp(ByRef fn As String) As String

        ' For analyzing the file name and translating its extension .bmp
        ' It has originally designed for thumbnail manipulation

        Dim fnext As String
        Dim lyn, ln As Integer
        ' The old extension stays in the new name, so "a.jpg" and "a.png" give "a-jpg.bmp" and
        ' "a-png.bmp". Folder separators are not checked, so "C:\a.b\c" becomes "C:\a-b\c.bmp".
        lyn = InStrRev(fn, ".", -1, CompareMethod.Text)
        ln = Len(fn) - lyn
        If lyn = 0 Or ln < 1 Then
            fn2bmp = ""
            Exit Function
        Else
            fnext = Left(fn, lyn - 1) + "-" + Right(fn, ln) + ".bmp"
            fn2bmp = fnext
        End If
    End Function
    ' =============================================================================
    Function Double2UnderbarString(ByRef dval As Double) As String
        Dim dtmp As Double
        Dim itmp As Long
        Dim l, s As String
        Dim i As Integer
        ' convert double-variable to the string, specifying 1000/1.
        ' this convertion does not need the sub of int-number conversion.
        dtmp = dval * 10000.0#
        ' This chooses the fewest decimals, up to four, that keep the last digit after rounding.
        ' For 1.25, 12500 and 1250 end in 0 but 125 does not, so "0.00" is used: "1.25" becomes
        ' "1_25". The value 3.0 gives "3".
        itmp = Int(dtmp + 0.5)
        If itmp Mod 10 <> 0 Then
            l = Format(dval, "0.0000")
        Else
            dtmp = dval * 1000.0
            itmp = Int(dtmp + 0.5)
            If itmp Mod 10 <> 0 Then
                l = Format(dval, "0.000")
            Else
                dtmp = dval * 100.0
                itmp = Int(dtmp + 0.5)
                If itmp Mod 10 <> 0 Then
                    l = Format(dval, "0.00")
                Else
                    dtmp = dval * 10.0
                    itmp = Int(dtmp + 0.5)
                    If itmp Mod 10 <> 0 Then
                        l = Format(dval, "0.0")
                    Else
                        l = Format(dval, "0")
                    End If
                End If
            End If
        End If
        i = InStr(1, l, ".", CompareMethod.Text)
        If i > 0 Then
            s = Left(l, i - 1) + "_" + Right(l, Len(l) - i)
        Else
            s = l
        End If
        Double2UnderbarString = s
    End Function
    Function Double2String(ByVal dval As Double, ByVal nfp As Integer)
        Dim iv As Long
        Dim ip, one As Integer
        Dim v As Double
        Dim v0, v1, v10 As Double
        Dim ret As String

        ' convert double-variable to the string, specifying 1000/1.
        ' For small value

        If dval >= 0.0# Then
            one = 1
        Else
            ' The sign is taken off here and put back after rounding, so the digit loop below only
            ' handles values of zero or more.
            dval = -dval
            one = -1
        End If
        If nfp > 8 Then
            nfp = 8
        End If
        v = 10.0 ^ nfp
        ' The assignment converts to Long with rounding, so dval times 10^nfp must fit a Long;
        ' with nfp = 8, dval must stay below about 9.2E+10.
        iv = dval * v

        v = iv / v
        ip = nfp
        ' Trailing zero digits are dropped from the right. For dval=1.5 and nfp=3, v=1.5: ip=3
        ' gives v10=0, ip=2 gives 0, and ip=1 gives 5, so nfp=1 and the result is "1p5". For 2.0
        ' the result is "2", with no "p".
        For in0 As Integer = nfp To 1 Step -1
            v0 = Int(v * 10 ^ ip)
            v1 = Int(v * 10 ^ (ip - 1))
            v10 = v0 - v1 * 10
            If v10 <> 0 Then
                Exit For
            End If
            ip = ip - 1
        Next
        nfp = ip

        If one < 0 Then
            v = -v
        End If

        ' Eight fixed decimals make sure a "." is present, so Mid can take the first nfp digits
        ' after it.
        ret = Format(v, "0.00000000")
        Dim i As Integer
        i = InStr(1, ret, ".", CompareMethod.Text)

        If i > 0 Then
            If nfp > 0 Then
                Double2String = Left(ret, i - 1) + "p" + Mid(ret, i + 1, nfp)
            Else
                Double2String = Left(ret, i - 1)
            End If
        Else
            Double2String = ret
        End If

    End Function
    Function DelCRLF(ByRef str0 As String) As String
        Dim i, j, len_str0 As Integer

        ' str0 is passed ByRef, so the caller's variable is also changed to the result.
        len_str0 = Len(str0)
        j = 1
        For i = 1 To len_str0
            ' j is not moved forward after a removal, because the text has shifted left. For "a"
            ' CR LF "b", j=2 and the result is "ab". Trim removes spaces only.
            j = InStr(j, str0, Chr(&HD) & Chr(&HA), CompareMethod.Text)

            If j = 0 Then
                Exit For
            End If

            str0 = Left(str0, j - 1) + Right(str0, len_str0 - j - 1)
            len_str0 = len_str0 - 2
        Next i

        str0 = Trim(str0)
        DelCRLF = str0

    End Function
    Function LF2CommaSpace(ByRef str0 As String) As String
        Dim i, j, len_str0 As Integer

        j = 1
        len_str0 = Len(str0)
        For i = 1 To len_str0
            ' Each LF becomes a comma and two spaces, and a CR before it stays. j moves past the
            ' inserted three characters. For "a" LF "b" the result is "a,  b". str0 is changed for
            ' the caller too.
            j = InStr(j, str0, Chr(&HA), CompareMethod.Text)

            If j = 0 Then
                Exit For
            End If

            str0 = Left(str0, j - 1) + ",  " + Right(str0, len_str0 - j)
            len_str0 = Len(str0)
            j = j + 3
        Next i

        str0 = Trim(str0)
        LF2CommaSpace = str0

    End Function
    Function Formatnchar(ByRef n As Integer, ByRef X As Integer, ByRef formatstr As String) As String
        Dim i, len1 As Integer
        Dim s As String

        ' The string is padded with spaces on the left up to n characters and is never cut. For
        ' X=7, "00" and n=4, the result is "  07".
        s = Format(X, formatstr)
        len1 = Len(s)

        For i = len1 + 1 To n
            s = " " + s
        Next i
        Formatnchar = s
    End Function

End Module
