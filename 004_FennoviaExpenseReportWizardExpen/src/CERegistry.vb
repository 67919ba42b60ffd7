''' <summary>
''' Wraps the Windows CE registry functions exported by Coredll.dll behind shared methods that take
''' and return raw integer key handles. A caller opens or creates a key with OpenKey or CreateKey,
''' passes the returned handle to the query and set methods, and releases it with CloseKey. The
''' class keeps no state of its own between calls. The open, create and set methods show native
''' error codes and caught exceptions to the user in a message box instead of throwing them. Queries
''' read a value in two native calls, one for its type and size and one for its bytes, and return a
''' default when the stored type differs from the one asked for.
''' </summary>
Public Class CERegistry
#Region "Declarations"
	''' <summary>
	''' Wide-character entry points of the CE registry API, with handles passed as 32-bit Integers
	''' and data as Byte arrays; the ByRef arguments receive handles, types, sizes or dispositions
	''' written back by the native call.
	''' </summary>
	Private Declare Function RegOpenKeyExW Lib "Coredll.dll" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
	Private Declare Function RegCreateKeyExW Lib "Coredll.dll" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal lpReserved As Integer, ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As Integer, ByRef lpSecurityAttributes As Integer, ByRef phkResult As Integer, ByRef lpdwDisposition As Integer) As Integer
	Private Declare Function RegQueryValueExW Lib "Coredll.dll" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData() As Byte, ByRef lpcbData As Integer) As Integer
	Private Declare Function RegSetValueExW Lib "Coredll.dll" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByVal lpType As Integer, ByVal lpData() As Byte, ByVal lpcbData As Integer) As Integer
	Private Declare Function RegCloseKey Lib "Coredll.dll" (ByVal hKey As Integer) As Integer

    ''' <summary>
    ''' Registry value type codes; the query methods compare the type returned with each value
    ''' against these, and the set methods pass them to RegSetValueExW.
    ''' </summary>
    Private Const REG_SZ = 1
    Private Const REG_EXPAND_SZ = 2
    Private Const REG_BINARY = 3
    Private Const REG_DWORD = 4
#End Region

#Region "Enumerated Types"
    ''' <summary>
    ''' Values RegCreateKeyExW writes back to say whether CreateKey made a new key or opened one
    ''' that already existed.
    ''' </summary>
    Public Enum KeyDisposition
        REG_CREATED_NEW_KEY = 1
        REG_OPENED_EXISTING_KEY = 2
    End Enum

    ''' <summary>
    ''' Windows predefined root key handles, passed straight through as the hKey argument of the
    ''' open and create calls.
    ''' </summary>
    Public Enum RootKey
        HKEY_CLASSES_ROOT = &H80000000
        HKEY_CURRENT_USER = &H80000001
        HKEY_LOCAL_MACHINE = &H80000002
        HKEY_USERS = &H80000003
    End Enum
#End Region

#Region "Open/Create/Close Registry Key Functions"
    ' This function opens an existing registry key
    Public Shared Function OpenKey(ByVal RootKey As RootKey, ByVal SubKey As String) As Integer
        ' Starts at 0 so that, if the native call throws, the returned handle is 0.
        Dim hKey As Integer = 0
        Dim Result As Integer = 0
        Dim bKeyName(SubKey.Length - 1) As Char

        Try
            bKeyName = SubKey.ToCharArray()
            Result = RegOpenKeyExW(RootKey, SubKey, 0, 0, hKey)
        Catch e As Exception
            MsgBox("Exception opening key: " & e.Message, MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
        End Try
        ' A nonzero Result is the native error code; it is only displayed, and the function
        ' returns its handle either way.
        If Result <> 0 Then
            MsgBox("Failed to open key: " & Result.ToString, MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
        End If
        Return hKey
    End Function

    ' This function opens an existing or new registry key
    Public Shared Function CreateKey(ByVal RootKey As RootKey, ByVal SubKey As String, ByVal KeyClass As String, ByRef Disposition As KeyDisposition) As Integer
        Dim SecutityDescriptor As Integer = 0
        Dim hKey As Integer = 0
        Dim TempDisposition As Integer = 0
        Dim Result As Integer = 0
        Dim bKeyName(SubKey.Length - 1) As Char

        Try
            bKeyName = SubKey.ToCharArray()
            ' Options and security attributes are passed as zero, and TempDisposition receives
            ' whether the key was created or opened.
            Result = RegCreateKeyExW(RootKey, SubKey, 0, KeyClass, 0, 0, SecutityDescriptor, hKey, TempDisposition)
        Catch e As Exception
            MsgBox("Exception creating key: " & e.Message, MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
        End Try
        If Result <> 0 Then
            MsgBox("Failed to create key: " & Result.ToString, MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
        Else
            ' Disposition is written only on success, so after a failure the caller's variable
            ' keeps the value it had.
            Disposition = TempDisposition
        End If
        Return hKey
    End Function

    ' This function closes an existing registry key
    Public Shared Function CloseKey(ByRef hKey As Integer) As Boolean
        Dim Result As Integer = RegCloseKey(hKey)
        If Result <> 0 Then
            Return False
        Else
            ' Clearing the caller's variable through ByRef marks the handle as released; on
            ' failure it is left unchanged and False is returned.
            hKey = 0
            Return True
        End If
    End Function
#End Region

#Region "Query/Set Value Functions"
    ' Queries an integer value
    Public Shared Function QueryValueInteger(ByVal hKey As Integer, ByVal ValueName As String) As Integer
        Dim Value As Integer = 0
        Dim Result As Integer = 0
        Dim Type As Integer = 0
        Dim Size As Integer = 0
        Dim Data() As Byte = Nothing

        ' The first call passes no buffer, so it only reports the value's type and its size in
        ' bytes into Type and Size.
        Result = RegQueryValueExW(hKey, ValueName, 0, Type, Data, Size)
        ' ReDim with upper bound Size allocates Size + 1 bytes, so a 4-byte DWORD gets a 5-byte
        ' buffer.
        ReDim Data(Size)
        ' The second call fills Data and sets Size to the number of bytes written.
        Result = RegQueryValueExW(hKey, ValueName, 0, Type, Data, Size)

        ' Any type other than REG_DWORD returns 0, which cannot be told apart from a stored value
        ' of 0.
        If Type = REG_DWORD Then
            ' Reads the first four bytes as an Int32 in the machine's byte order.
            Value = BitConverter.ToInt32(Data, 0)
            Return Value
        Else : Return 0
        End If
    End Function

    ' Queries a binary value
    Public Shared Function QueryValueBinary(ByVal hKey As Integer, ByVal ValueName As String) As Byte()
        Dim Result As Integer = 0
        Dim Type As Integer = 0
        Dim Size As Integer = 0
        Dim Data() As Byte = Nothing

        ' Same size-then-data sequence as QueryValueInteger, so the array returned is one byte
        ' longer than the size the first call reported.
        Result = RegQueryValueExW(hKey, ValueName, 0, Type, Data, Size)
        ReDim Data(Size)
        Result = RegQueryValueExW(hKey, ValueName, 0, Type, Data, Size)

        ' Returns Nothing unless the stored type is REG_BINARY, so callers must check for Nothing
        ' before using the array.
        If Type = REG_BINARY Then
            Return Data
        Else : Return Nothing
        End If
    End Function

    ' Queries a string value
    Public Shared Function QueryValueString(ByVal hKey As Integer, ByVal ValueName As String) As String
        Dim Result As Integer = 0
        Dim Type As Integer = 0
        Dim Size As Integer = 0
        Dim Data() As Byte = Nothing
        Result = RegQueryValueExW(hKey, ValueName, 0, Type, Data, Size)
        ReDim Data(Size)
        Result = RegQueryValueExW(hKey, ValueName, 0, Type, Data, Size)
        If Type = REG_SZ Or Type = REG_EXPAND_SZ Then
            ' Decodes only the first Size bytes as UTF-16, leaving out the extra byte from the
            ' ReDim; REG_EXPAND_SZ text is returned as stored, without expanding it.
            Return System.Text.Encoding.Unicode.GetString(Data, 0, Size)
        Else
            Return ""
        End If
    End Function

    ' Sets an integer value
    Public Shared Function SetValueInteger(ByVal hKey As Integer, ByVal ValueName As String, ByVal Value As Integer) As Boolean
        Dim Result As Integer = 0
        ' GetBytes of an Integer yields four bytes, and that length is passed as the data size.
        Dim Data() As Byte = BitConverter.GetBytes(Value)

        Try
            Result = RegSetValueExW(hKey, ValueName, 0, REG_DWORD, Data, Data.GetLength(0))
            If Result <> 0 Then
                MsgBox("Failed to set value: " & Result.ToString, MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
                Return False
            End If
        Catch e As Exception
            MsgBox("Exception setting value: " & e.Message, MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
            Return False
        End Try
        Return True
    End Function

    ' Sets a string value
    Public Shared Function SetValueString(ByVal hKey As Integer, ByVal ValueName As String, ByVal Value As String) As Boolean
        Dim Result As Integer = 0
        ' The upper bound is the UTF-16 byte count plus 1, so the array is two bytes longer than
        ' the text; for "ab" that is 4 text bytes in an array of 6, leaving bytes 4 and 5 zero as
        ' the wide-character terminator.
        Dim Data(System.Text.Encoding.Unicode.GetByteCount(Value) + 1) As Byte
        System.Text.Encoding.Unicode.GetBytes(Value, 0, Value.Length, Data, 0)
        Data(Data.GetUpperBound(0)) = 0 ' add the Nul terminator

        Try
            ' The length passed includes the two terminator bytes.
            Result = RegSetValueExW(hKey, ValueName, 0, REG_SZ, Data, Data.GetLength(0))
            If Result <> 0 Then
                MsgBox("Failed to set value: " & Result.ToString, MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
                Return False
            End If
        Catch e As Exception
            MsgBox("Exception setting value: " & e.Message, MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
            Return False
        End Try
        Return True
    End Function

    ' Sets a binary value
    Public Shared Function SetValueBinary(ByVal hKey As Integer, ByVal ValueName As String, ByVal Value() As Byte) As Boolean
        Dim Result As Integer = 0

        Try
            ' The whole array is written; if Value is Nothing, reading its length throws inside
            ' the Try, so the user sees the exception message and the function returns False.
            Result = RegSetValueExW(hKey, ValueName, 0, REG_BINARY, Value, Value.GetLength(0))
            If Result <> 0 Then
                MsgBox("Failed to set value key: " & Result.ToString, MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
                Return False
            End If
        Catch e As Exception
            MsgBox("Exception setting value: " & e.Message, MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
            Return False
        End Try
        Return True
    End Function
#End Region

#Region "RootKey conversion function"
    ' Convert string value for RootKey into Enumeration value
    Public Shared Function RootNameToValue(ByVal KeyName As String) As RootKey

        ' Compares KeyName exactly and case-sensitively with the enum member names, so the input
        ' must be spelled like "HKEY_LOCAL_MACHINE".
        If KeyName.Equals(RootKey.HKEY_LOCAL_MACHINE.ToString) Then
            Return RootKey.HKEY_LOCAL_MACHINE
        ElseIf KeyName.Equals(RootKey.HKEY_CLASSES_ROOT.ToString) Then
            Return RootKey.HKEY_CLASSES_ROOT
        ElseIf KeyName.Equals(RootKey.HKEY_CURRENT_USER.ToString) Then
            Return RootKey.HKEY_CURRENT_USER
        ElseIf KeyName.Equals(RootKey.HKEY_USERS.ToString) Then
            Return RootKey.HKEY_USERS
        End If
    End Function
#End Region

End Class
