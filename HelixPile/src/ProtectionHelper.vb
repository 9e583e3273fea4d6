' Finds a protection box through the CBIOS4NET manager types: first on the local machine, then
' over the network when MOD_Parameters.PerformNetworkCheck is set. A box is accepted only when its
' DeveloperID equals _dvid. The constructor runs this search once and keeps the handle in _cBoxH
' for the life of the object. The public checks each open the partition, log in, read or verify
' one data object and dispose the box again. They return False, 0 or Nothing when no box was
' found. On network boxes, lockLicense and releaseLicense share the opened box in _box and are
' meant to be called in that order.
Imports Microsoft.Win32
Imports CBIOS4NET
Imports CBIOS4NET.Locale


Public Class ProtectionHelper
    ''' <summary>
    ''' Each member's value is a slot index that checkModule multiplies by _do.SizeInBytes to get a
    ''' byte offset.
    ''' </summary>
    Public Enum Modules
        first = 0
        second = 1
        third = 2
        fourth = 3
        fifth = 4
    End Enum

    ''' <summary>
    ''' The application's assembly name is appended to this key, so each application keeps its own
    ''' Server and Port values, read by searchRegistry and written by saveRegistry.
    ''' </summary>
    Private Const _registryString As String = "HKEY_CURRENT_USER\SOFTWARE\MARX Software Security\Application Data\AutoCrypt\Network\"

    ''' <summary>
    ''' Holds the LocalCBManager or NetworkCBManager that found the box, or Nothing when the search
    ''' failed; the network-only methods test its type.
    ''' </summary>
    Private _cbManager As CryptoboxManager
    ''' <summary>
    ''' Handle of the box whose DeveloperID matched; Nothing means no usable box, and the public
    ''' methods that use it return early in that case.
    ''' </summary>
    Private _cBoxH As BoxHandle
    ''' <summary>
    ''' Used only by lockLicense, which opens the box into it, and releaseLicense, which needs it to
    ''' unlock; the other methods declare a local of the same name.
    ''' </summary>
    Private _box As Cryptobox

    Private _appName As String
    ''' <summary>
    ''' Anonymous object held in an untyped field, so .Num is resolved late; every Open call uses
    ''' this partition number.
    ''' </summary>
    Private _partition = New With {.Num = CUShort(302)}
    ''' <summary>
    ''' User password for the seat-count and lock calls; checkModuleX and the data-object readers
    ''' take their password as an argument instead.
    ''' </summary>
    Private _password As String = "YOUR_CRYPTOBOX_PASSWORD"

    Private _dvid As Integer = 328384

    ''' <summary>
    ''' SizeInBytes is 4*2 = 8 and acts as the stride between module slots, so module third sits at
    ''' byte offset 2*8 = 16.
    ''' </summary>
    Private _do = New With {.Id = CUShort(1), .Ram = CBIOS4NET.RAM.Ram1, .SizeInBytes = CUInt(4 * 2)}

    ''' <summary>
    ''' Shared by all instances; lockLicense sets it to False after a successful lock.
    ''' </summary>
    Public Shared firstRun As Boolean = True

    ''' <summary>
    ''' The assembly name of o, or of this class when o is omitted, selects the registry key; the
    ''' box search runs at once, so construction can end in the server dialog.
    ''' </summary>
    Public Sub New(Optional ByVal o = Nothing)
        If o IsNot Nothing Then
            _appName = o.GetType().Assembly.GetName().Name
        Else
            _appName = Me.[GetType]().Assembly.GetName().Name
        End If
        selectBox()
    End Sub

    Public Function isNetworkBox() As Boolean
        If _cbManager Is Nothing Then
            Return False
        End If
        If TypeOf _cbManager Is NetworkCBManager Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads NetLicences from GetAppLicences; 0 is also returned for no box, a local box or an
    ''' error, so those cases look the same as a box with zero seats.
    ''' </summary>
    Public Function maxNetworkSeats() As Byte
        If _cbManager Is Nothing Then
            Return 0
        End If
        If Not (TypeOf _cbManager Is NetworkCBManager) Then
            Return 0
        End If
        Dim result As Byte = 0
        If _cBoxH Is Nothing Then
            Return 0
        End If

        Try
            ' This local _box shadows the field, so the box kept open by lockLicense is not
            ' touched here.
            Dim _box = _cBoxH.Open(_partition.Num)
            Try
                _box.Login(CryptoboxLoginType.User, _password)
                result = _box.GetAppLicences().NetLicences
                _box.Logout()
            Catch ex As CBIOS4NET.CBIOSException
                log(ex.Message)
            Finally
                _box.Dispose()
            End Try
        Catch ex As CBIOS4NET.CBIOSException
            log(ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Same flow as maxNetworkSeats, but reads NetLicences from CheckAppLicences instead of
    ''' GetAppLicences.
    ''' </summary>
    Public Function freeNetworkSeats() As Byte
        If _cbManager Is Nothing Then
            Return 0
        End If
        If Not (TypeOf _cbManager Is NetworkCBManager) Then
            Return 0
        End If
        Dim result As Byte = 0
        If _cBoxH Is Nothing Then
            Return 0
        End If

        Try
            Dim _box = _cBoxH.Open(_partition.Num)
            Try
                _box.Login(CryptoboxLoginType.User, _password)
                result = _box.CheckAppLicences().NetLicences
                _box.Logout()
            Catch ex As CBIOS4NET.CBIOSException
                log(ex.Message)
            Finally
                _box.Dispose()
            End Try
        Catch ex As CBIOS4NET.CBIOSException
            log(ex.Message)
        End Try

        Return result
    End Function

    Public Function checkBox() As Boolean
        If _cBoxH Is Nothing Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Maps the enum to a slot from 0 to 4 and turns it into a byte offset, so fifth gives 4*8 =
    ''' 32; a value outside the enum, possible through a cast, returns False.
    ''' </summary>
    Public Function checkModule(ByVal password As Byte(), ByVal m As Modules) As Boolean
        If _cBoxH Is Nothing Then
            Return False
        End If
        Dim offset As UInteger
        Select Case m
            Case Modules.first
                offset = 0
            Case Modules.second
                offset = 1
            Case Modules.third
                offset = 2
            Case Modules.fourth
                offset = 3
            Case Modules.fifth
                offset = 4
            Case Else
                Return False
        End Select
        offset *= _do.SizeInBytes
        Return checkModuleX(password, offset)
    End Function


    ''' <summary>
    ''' True only when the partition connects, login with the caller's password succeeds and the
    ''' expiring data object at this byte offset passes Verify with the same bytes.
    ''' </summary>
    Public Function checkModuleX(ByVal password As Byte(), ByVal offset As UInteger) As Boolean
        If _cBoxH Is Nothing Then
            Return False
        End If

        Dim result As Boolean = False

        Try
            Dim _box = _cBoxH.Open(_partition.[Num])
            ' The data object is added to a new Partition, and Connect binds it to the open box;
            ' Clear in Finally detaches it before the box is disposed.
            Dim boxPartition = New CBIOS4NET.Partition()
            Dim _modul = New CBIOS4NET.DataObjectExpirationDateEx(_do.Id, _do.Ram, offset)

            Try
                boxPartition.Add(_modul)

                If boxPartition.Connect(_box) Then
                    _box.Login(CryptoboxLoginType.User, password)
                    If _modul.Verify(password) Then
                        result = True
                    End If
                    _box.Logout()
                End If
            Catch ex As CBIOS4NET.CBIOSException
                log(ex.Message)
            Finally
                boxPartition.Clear()
                _box.Dispose()
            End Try
        Catch ex As CBIOS4NET.CBIOSException
            log(ex.Message)
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Formats BoxName as eight uppercase hex digits, so 255 becomes 0x000000FF.
    ''' </summary>
    Public Function boxName() As String
        If _cBoxH Is Nothing Then
            Return ""
        End If
        Return String.Format("0x{0}", _cBoxH.BoxName.ToString("X8"))
    End Function

    ''' <summary>
    ''' Reads the crypto data object at offset with the password and returns only its first two
    ''' bytes as ASCII; Nothing means no box, no connection or a caught error.
    ''' </summary>
    Public Function checkDataObject(ByVal password As Byte(), ByVal offset As UInteger) As String
        If _cBoxH Is Nothing Then
            Return Nothing
        End If


        ' Open sits before the Try, so an exception raised here is not handled by the Catch below
        ' and reaches the caller.
        Dim _box = _cBoxH.Open(_partition.Num)
        Dim boxPartition = New CBIOS4NET.Partition
        ' This local _do shadows the field, which is why the field is reached as Me._do for Id and
        ' Ram.
        Dim _do = New CBIOS4NET.CryptoDataObjectMemory(Me._do.Id, Me._do.Ram, offset)

        Try
            boxPartition.Add(_do)
            If boxPartition.Connect(_box) Then
                _box.Login(CryptoboxLoginType.User, password)
                Dim serialstr As Byte() = _do.Get(password)
                Dim databuffer As String = System.Text.Encoding.ASCII.GetString(serialstr, 0, 2)
                _box.Logout()
                ' Returning from inside Try still runs Finally, so the partition is cleared and
                ' the box disposed.
                Return databuffer
            End If
        Catch ex As CBIOSException
            log(ex.Message)
        Finally
            boxPartition.Clear()
            _box.Dispose()
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Like checkDataObject, but reads a plain DataObjectMemory: GetMemory fetches 16 bytes and
    ''' only the first two are returned as ASCII.
    ''' </summary>
    Public Function checkStandardDataObject(ByVal password As Byte(), ByVal offset As UInteger) As String
        If _cBoxH Is Nothing Then
            Return Nothing
        End If


        Dim _box = _cBoxH.Open(_partition.Num)
        Dim boxPartition = New CBIOS4NET.Partition
        Dim _do = New CBIOS4NET.DataObjectMemory(Me._do.Id, Me._do.Ram, offset)

        Try
            boxPartition.Add(_do)
            If boxPartition.Connect(_box) Then
                _box.Login(CryptoboxLoginType.User, password)
                Dim serialstr As Byte() = _do.GetMemory(16)
                Dim databuffer As String = System.Text.Encoding.ASCII.GetString(serialstr, 0, 2)
                _box.Logout()
                Return databuffer
            End If
        Catch ex As CBIOSException
            log(ex.Message)
        Finally
            boxPartition.Clear()
            _box.Dispose()
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' A local box wins. The network search runs only when no local box matched and the network
    ''' flag is set, and both searches leave _cbManager as Nothing when they fail.
    ''' </summary>
    Private Sub selectBox()
        If searchLocal() Then
            Return
        End If
        If MOD_Parameters.PerformNetworkCheck Then
            If searchNetwork() Then
                Return
            End If
        End If
    End Sub

    Private Function searchLocal() As Boolean
        ' Set before scanning because the parameterless scanBoxes reads _cbManager.
        _cbManager = New CBIOS4NET.LocalCBManager
        If scanBoxes() Then
            Return True
        End If
        _cbManager = Nothing
        Return False
    End Function


    ''' <summary>
    ''' Opens the box into the _box field and keeps it for releaseLicense. On failure it clears both
    ''' _box and _cBoxH, after which this instance's checks give their no-box results.
    ''' </summary>
    Public Function lockLicense() As Boolean
        If _cbManager Is Nothing Then
            Return False
        End If
        If Not (TypeOf _cbManager Is NetworkCBManager) Then
            Return False
        End If
        If _cBoxH Is Nothing Then
            Return False
        End If

        Dim success As Boolean = False
        Try
            _box = _cBoxH.Open(_partition.Num)
            Try
                _box.Login(CryptoboxLoginType.User, _password)
                _box.LockLicence()
                firstRun = False
                success = True
            Catch ex As CBIOS4NET.CBIOSException
                log(ex.Message)
            Finally
                ' Runs on success as well; _box stays set, and releaseLicense logs in again before
                ' unlocking.
                _box.Logout()
                If Not (success) Then
                    _box = Nothing
                    _cBoxH = Nothing
                End If

            End Try
        Catch ex As CBIOS4NET.CBIOSException
            log(ex.Message)
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Does nothing unless an earlier lockLicense left _box set; after unlocking it clears _box, so
    ''' a second call returns early.
    ''' </summary>
    Public Sub releaseLicense()
        If _cbManager Is Nothing Then
            Return
        End If
        If Not (TypeOf _cbManager Is NetworkCBManager) Then
            Return
        End If
        If _cBoxH Is Nothing Then
            Return
        End If
        If _box Is Nothing Then
            Return
        End If

        Try
            _box.Login(CryptoboxLoginType.User, _password)
            _box.UnlockLicence()
        Catch ex As CBIOS4NET.CBIOSException
            log(ex.Message)
        Finally
            _box.Logout()
            _box = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Uses its own NetworkCBManager, which stays connected on success but is not stored; only
    ''' _cBoxH is set, by the scan. UShort.Parse needs the port as text from 0 to 65535.
    ''' </summary>
    Private Function connect(ByVal serverName As String, ByVal serverPort As String) As Boolean
        Dim cbManager As NetworkCBManager = New NetworkCBManager
        Try
            cbManager.Connect(serverName, UShort.Parse(serverPort))
            If Not (scanBoxes(cbManager)) Then
                cbManager.Disconnect()
            Else
                Return True
            End If

        Catch ex As CBIOS4NET.CBIOSException
            log(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Connects the manager passed in, which searchNetwork supplies as _cbManager, and disconnects
    ''' it again if no box on that server passes _checkBox.
    ''' </summary>
    Private Function connect(ByVal serverName As String, ByVal serverPort As String, ByRef cbManager As NetworkCBManager) As Boolean
        Try
            cbManager.Connect(serverName, UShort.Parse(serverPort))
            If Not (scanBoxes(cbManager)) Then
                cbManager.Disconnect()
            Else
                Return True
            End If

        Catch ex As CBIOS4NET.CBIOSException
            log(ex.Message)
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Port is read only after a non-empty Server; any exception or empty value gives False.
    ''' </summary>
    Private Function searchRegistry(ByRef serverName As String, ByRef serverPort As String) As Boolean
        Dim keyName As String = _registryString & _appName
        Try
            serverName = CStr(Registry.GetValue(keyName, "Server", Nothing))
        Catch ex As Exception
            serverName = Nothing
        End Try
        If String.IsNullOrEmpty(serverName) Then
            Return False
        End If
        Try
            serverPort = CStr(Registry.GetValue(keyName, "Port", Nothing))
        Catch ex As Exception
            serverPort = Nothing
        End Try
        If String.IsNullOrEmpty(serverPort) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Passes 2000 to ScanNetwork and tries each server reporting at least one box, stopping at the
    ''' first that connects; its name and scan port are passed back so searchNetwork can save them.
    ''' </summary>
    Private Function broadcast(ByRef serverName As String, ByRef serverPort As String) As Boolean
        Dim servers As ServerInfo() = DirectCast(_cbManager, NetworkCBManager).ScanNetwork(2000)
        For Each s As ServerInfo In servers
            If s.BoxCount <> 0 Then
                If connect(s.Name, s.ScanPort.ToString()) Then
                    serverName = s.Name
                    serverPort = s.ScanPort.ToString()
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds a string by turning each serial-number byte into a character with Chr.
    ''' </summary>
    Public Function GetUSBserial() As String
        Dim strUSBserial As String
        For i As Integer = 0 To _cBoxH.SerialNumber.GetUpperBound(0)
            strUSBserial = strUSBserial & Chr(_cBoxH.SerialNumber(i))
        Next
        Return strUSBserial
    End Function

    ''' <summary>
    ''' Tries sources in order: TempNetSettings with ServerNameGLOBAL and ServerPortGLOBAL,
    ''' otherwise the registry, then a network scan, then the dialog. The server that works is
    ''' written back to the registry, so the next run finds it there.
    ''' </summary>
    Private Function searchNetwork() As Boolean
        _cbManager = New NetworkCBManager
        Dim success As Boolean = False
        Dim serverName As String = Nothing
        Dim serverPort As String = Nothing

        If TempNetSettings() = True Then
            serverName = ServerNameGLOBAL
            serverPort = ServerPortGLOBAL
            success = connect(serverName, serverPort, CType(_cbManager, NetworkCBManager))

        Else

            If searchRegistry(serverName, serverPort) Then
                success = connect(serverName, serverPort, CType(_cbManager, NetworkCBManager))
            End If
        End If


        If Not (success) Then
            success = broadcast(serverName, serverPort)
        End If
        If Not (success) Then
            success = promptForServer(serverName, serverPort)
            If success Then
                success = connect(serverName, serverPort, CType(_cbManager, NetworkCBManager))
            End If
        End If
        If Not (success) Then
            _cbManager = Nothing
        Else
            saveRegistry(serverName, serverPort)
        End If
        Return success
    End Function

    ''' <summary>
    ''' Accepts the current _cBoxH only if the opened box reports a DeveloperID equal to _dvid; the
    ''' box is disposed right after the read.
    ''' </summary>
    Private Function _checkBox() As Boolean
        Dim result As Boolean = False
        Try
            Dim _box = _cBoxH.Open(_partition.Num)
            Dim devID As Integer = _box.DeveloperID
            _box.Dispose()
            If devID = _dvid Then
                result = True
            End If
        Catch ex As CBIOS4NET.CBIOSException
            log(ex.Message)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Receives every caught CBIOSException message; its body is empty, so failures show only
    ''' through return values.
    ''' </summary>
    Private Sub log(ByVal s As String)
    End Sub

    ''' <summary>
    ''' Puts each handle into _cBoxH in turn because _checkBox reads the field. A rejected handle is
    ''' reset to Nothing, so afterwards _cBoxH holds the first match or Nothing.
    ''' </summary>
    Private Function scanBoxes() As Boolean
        Try
            For Each handle As BoxHandle In _cbManager.ScanBoxes()
                Me._cBoxH = handle
                If _checkBox() Then
                    Return True
                End If
                Me._cBoxH = Nothing
            Next
        Catch ex As CBIOS4NET.CBIOSException
            log(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Same loop over a manager passed in; the parameter is untyped, so ScanBoxes is late-bound and
    ''' its result cast to BoxHandle().
    ''' </summary>
    Private Function scanBoxes(ByRef cbManagerr) As Boolean
        Try
            For Each handle As BoxHandle In DirectCast(cbManagerr.ScanBoxes(), BoxHandle())
                Me._cBoxH = handle
                If _checkBox() Then
                    Return True
                End If
                Me._cBoxH = Nothing
            Next
        Catch ex As CBIOS4NET.CBIOSException
            log(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Shows FRM_IP prefilled with the last tried name and port; only OK hands back the edited
    ''' values.
    ''' </summary>
    Private Function promptForServer(ByRef serverName As String, ByRef serverPort As String) As Boolean
        Dim frm = New FRM_IP(serverName, serverPort)
        If DialogResult.OK = frm.ShowDialog() Then
            serverName = frm.ServerName
            serverPort = frm.ServerPort
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Write failures are ignored, so a server that was not saved is simply searched for again next
    ''' time.
    ''' </summary>
    Private Sub saveRegistry(ByVal serverName As String, ByVal serverPort As String)
        Dim keyName As String = _registryString & _appName
        Try
            Registry.SetValue(keyName, "Server", serverName)
            Registry.SetValue(keyName, "Port", serverPort)
        Catch ex As Exception
        End Try
    End Sub
End Class
