' Runs self-checks against the executing assembly and throws when one fails. Strings for registry
' keys, value names and an error message are stored as byte arrays and rebuilt by two XOR passes
' and an ASCII decode. The checks compare the assembly's simple name with subkey names under a
' machine-wide key, its public key token and strong-name key with values passed in, and its MD5
' hash with one saved in the registry on first run. Each check stands alone and reports failure as
' an ApplicationException, except ParseHexBytes, which raises a SecurityException.
#Region " Imports "

Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.Security.Permissions
Imports System.Security.Policy
Imports System.Text
Imports Microsoft.Win32
Imports System.Reflection

#End Region

<EditorBrowsableAttribute(EditorBrowsableState.Never)> _
Partial Friend NotInheritable Class AssemblyIntegrityChecker
    Private Shared RunOnce As Boolean

#Region " Environment checks "
    Friend Shared Sub RunEnvironmentCheck()
        ' Skips all work when IsCheckDone reports the check as already done.
        If IsCheckDone() Then Exit Sub
        Dim sName As Byte() = { _
            88, 89, 81, 83, 60, 74, 89, 78, _
            79, 85, 83, 82 _
            }
        ' The two XOR passes with 17 and 13 equal one pass with 28, because XOR is associative;
        ' the result is then read as ASCII.
        ProcessDecodedName(DecodeAscii(XorBytes(XorBytes(sName, 17), 13)))
    End Sub
    Friend Shared Sub RunFallbackCheck()
        If IsCheckDone() Then Exit Sub
        Dim sName As Byte() = { _
            106, 107, 99, 97, 14, 120, 107, 124, _
            125, 103, 97, 96 _
            }
        ' Same pattern as RunEnvironmentCheck, with keys 22 and 56 that combine to 46.
        ProcessDecodedName(DecodeAscii(XorBytes(XorBytes(sName, 22), 56)))
    End Sub
    ''' <summary>
    ''' Returns a new array with each byte XORed by ecount and leaves the input untouched; with no
    ''' declared return type it yields Object, which callers pass straight into DecodeAscii or
    ''' another XorBytes. An empty array gives an empty result.
    ''' </summary>
    Friend Shared Function XorBytes(ByVal eb As Byte(), ByVal ecount As Integer)
        Dim i As Integer
        Dim c As Integer = eb.Length - 1
        Dim db(c) As Byte
        i = 0
        For counter = 0 To c
            db(i) = eb(i) Xor ecount
            i = i + 1
        Next
        XorBytes = db
    End Function
    Friend Shared Function DecodeAscii(ByVal eb As Byte()) As String
        ' Bytes above 127 have no ASCII meaning and come out as '?'.
        DecodeAscii = Encoding.ASCII.GetString(eb)
    End Function
#End Region

#Region " Check for unlicensed version of Meltevex "
    ''' <summary>
    ''' Opens the decoded key under HKEY_LOCAL_MACHINE read-only and throws when the executing
    ''' assembly's simple name matches the text before the first comma of any of its subkey names.
    ''' </summary>
    Friend Shared Sub ScanRegistryForBlockedAssembly()
        Dim RegistryKey As RegistryKey = Registry.LocalMachine
        Dim MeltevexKey As RegistryKey = RegistryKey.OpenSubKey( _
            DecodeAscii(XorBytes(XorBytes(New Byte() { _
                69, 89, 80, 66, 65, 87, 68, 83, 74, 91, 127, 117, 100, 121, 101, _
                121, 112, 98, 74, 69, 98, 100, 121, 120, 113, 88, 119, 123, 115, _
                74, 64, 115, 100, 127, 112, 127, 117, 119, 98, 127, 121, 120 _
            }, 27), _
        13)))
        If MeltevexKey Is Nothing Then Exit Sub
        Dim Validation As Hashtable = New Hashtable
        Dim ValidationKey As String = ""
        ' A subkey name without a comma makes index 1 out of range, and two names sharing a first
        ' part make Hashtable.Add throw ArgumentException.
        For Each Validato As String In MeltevexKey.GetSubKeyNames
            ValidationKey = Validato
            Dim ValidiateKey() As String = ValidationKey.Split(","c)
            Validation.Add(ValidiateKey(0), ValidiateKey(1))
        Next
        If MeltevexKey.SubKeyCount = 0 Then
            Exit Sub
        End If

        Dim Fullname As String = [Assembly].GetExecutingAssembly.FullName
        ' FullName starts with the simple name and a comma, so "Abc, Culture=neutral,
        ' PublicKeyToken=..." gives "Abc".
        Dim Name As String = Fullname.Substring(0, Fullname.IndexOf(","))
        ' Only the part before each comma is compared; the part after it is stored but never read.
        If Validation.Contains(Name) Then
            Throw New ApplicationException()
        End If
    End Sub
#End Region

#Region " Check for wrong public key token "
    ''' <summary>
    ''' Compares the first eight bytes of the expected token with the executing assembly's token and
    ''' throws on any difference. An assembly without a strong name has an empty token, and an
    ''' expected array shorter than eight bytes does the same harm, so either ends in
    ''' IndexOutOfRangeException rather than ApplicationException.
    ''' </summary>
    Friend Shared Sub VerifyPublicKeyToken(ByVal PublicKeyToken As Byte())

        Dim Token As Byte() = _
            [Assembly].GetExecutingAssembly.GetName.GetPublicKeyToken
        Dim Counter As Integer = 0
        For Counter = 0 To 7
            If PublicKeyToken(Counter) <> Token(Counter) Then
                Throw New ApplicationException()
            End If
        Next

    End Sub
    Friend Shared Function ParseHexBytes(ByVal s As String) As Byte()
        Try
            ' s.Length / 2 is floating-point division rounded to the upper bound, so 16 characters
            ' give bounds 0 to 8: nine bytes, the last left 0. VerifyPublicKeyToken reads only
            ' eight, so that trailing byte is never compared; an empty string returns a single 0.
            Dim x((s.Length / 2)) As Byte
            Dim Ctr As Integer
            Dim EndOfWhile As Integer
            Dim Counter2 As Integer
            EndOfWhile = s.Length - 1
            Ctr = 0
            ' For an odd length the last Substring runs past the end and throws; this, null input
            ' and non-hex digits all land in the Catch below.
            For Counter2 = 0 To EndOfWhile Step 2
                Dim Dumby As String = s.Substring(Counter2, 2).ToString
                Dim l9 As Integer = _
                    Integer.Parse(Dumby, Globalization.NumberStyles.HexNumber)
                x(Ctr) = Byte.Parse(l9.ToString)
                Ctr = Ctr + 1
            Next
            Return x
        Catch ex As Exception
            Throw New Security.SecurityException( _
                DecodeAscii(XorBytes(XorBytes(New Byte() { _
                    33, 6, 30, 9, 4, 1, 12, 72, 60, 7, 3, 13, 6, 70 _
                }, 33), 73)) _
            )
        End Try
    End Function

#End Region

#Region " Check for wrong strong name "
    ''' <summary>
    ''' Passing Nothing for name and version makes the condition match any assembly signed with this
    ''' public key, whatever its name or version.
    ''' </summary>
    Friend Shared Sub VerifyStrongName(ByVal PublicKey As Byte())
        Dim PublicKeyBlob As StrongNamePublicKeyBlob
        PublicKeyBlob = New StrongNamePublicKeyBlob(PublicKey)
        Dim snmc As StrongNameMembershipCondition
        snmc = New StrongNameMembershipCondition(PublicKeyBlob, Nothing, Nothing)
        Dim StrongNameEvidence As Evidence
        Dim Assem As [Assembly] = [Assembly].GetExecutingAssembly()
        StrongNameEvidence = Assem.Evidence
        If Not snmc.Check(StrongNameEvidence) Then
            Throw New System.ApplicationException()
        End If
    End Sub
#End Region

#Region " Check for bad hash key "
    Friend Shared Sub VerifyAssemblyHash(ByVal Key As String)
        VerifyAssemblyHash([Assembly].GetExecutingAssembly(), Key)
    End Sub
    ''' <summary>
    ''' Trusts the first run: when nothing is saved yet it writes the assembly's current MD5 and
    ''' returns, and every later run must match that value or throw. If FindHash finds no Hash
    ''' evidence, reading AsmHash.MD5 on that first run throws NullReferenceException.
    ''' </summary>
    Private Shared Sub VerifyAssemblyHash(ByVal Assem As [Assembly], ByVal Key As String)
        Dim SavedHash As Byte()
        Dim CallerEvidence As Evidence
        Dim AsmHash As Hash
        Dim ValueName As String
        CallerEvidence = Assem.Evidence
        AsmHash = FindHash(Assem)
        ValueName = DecodeAscii(XorBytes(XorBytes(New Byte() {61, 35}, 82), 39))
        SavedHash = Read(Key, ValueName)
        If SavedHash Is Nothing Then
            Store(Key, ValueName, AsmHash.MD5)
        Else
            Dim AsmMembership As HashMembershipCondition
            ' The condition hashes the assembly from its evidence with MD5 and compares the result
            ' with SavedHash, so any change to the assembly after the first run fails the check.
            AsmMembership = _
                New HashMembershipCondition(New MD5CryptoServiceProvider, SavedHash)
            If Not AsmMembership.Check(CallerEvidence) Then
                Throw New System.ApplicationException()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the first host evidence object whose type is exactly Hash; subclasses don't match,
    ''' and Nothing comes back when none is present.
    ''' </summary>
    Private Shared Function FindHash(ByVal Assem As [Assembly]) As Hash
        Dim HostEvidence As Evidence
        Dim Enumerator As System.Collections.IEnumerator
        HostEvidence = Assem.Evidence
        Enumerator = HostEvidence.GetHostEnumerator()
        While Enumerator.MoveNext()
            If Enumerator.Current.GetType() Is GetType(Hash) Then
                Return CType(Enumerator.Current, Hash)
            End If
        End While
        Return Nothing
    End Function
    Private Shared Function Read(ByVal KeyName As String, ByVal ValueName As String) As Byte()
        Dim regKey As RegistryKey
        regKey = Registry.LocalMachine.OpenSubKey(KeyName)
        If regKey IsNot Nothing Then
            ' A missing value gives Nothing; a value that exists but isn't binary makes the cast
            ' throw InvalidCastException.
            Return CType(regKey.GetValue(ValueName), Byte())
        Else
            Return Nothing
        End If
    End Function
    Private Shared Sub Store(ByVal KeyName As String, ByVal ValueName As String, ByVal Data As Byte())
        Dim regKey As RegistryKey
        ' CreateSubKey opens the key for writing, creating it if absent; a failure to create or
        ' write propagates to VerifyAssemblyHash's caller.
        regKey = Registry.LocalMachine.CreateSubKey(KeyName)
        regKey.SetValue(ValueName, Data)
    End Sub
#End Region

End Class
