Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml.Linq
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin.loader.proxyclass

Namespace AppUtility

''' <summary>
''' デバイス一覧のエクスポートファイル (*.psa) の読み書き。
''' 形式: ソルト (16 バイト), IV (16 バイト), 続けて DeviceList.xml と同じ XML (&lt;DeviceList&gt;&lt;Bean&gt;…) を
''' AES-256-CBC で暗号化したもの。鍵はパスワードとソルトから Rfc2898DeriveBytes で作る。
''' </summary>
Public Class CDeviceListManager

    Private Const SALT_SIZE As Integer = 16
    Private Const ITERATIONS As Integer = 10000

    Private m_DeviceList As New List(Of Bean)

    Public Sub New(ByVal appContext As Bean, ByVal manifests As List(Of CPluginManifest))
    End Sub

    ''' <summary>書き出す/読み込んだデバイスの一覧</summary>
    Public Property DeviceList() As List(Of Bean)
        Get
            Return m_DeviceList
        End Get
        Set(ByVal value As List(Of Bean))
            m_DeviceList = value
        End Set
    End Property

    ''' <summary>DeviceList をパスワードで暗号化して fileName に保存する</summary>
    Public Sub SaveAsWithCrypto(ByVal fileName As String, ByVal password As String)
        Dim root As New XElement("DeviceList")
        For Each device As Bean In m_DeviceList
            root.Add(device.ToXml())
        Next
        ' A fresh random salt on each save means the same password gives a different key for each
        ' file; the salt is stored in clear so LoadWithCrypto can derive the key again.
        Dim salt(SALT_SIZE - 1) As Byte
        Using rng As New RNGCryptoServiceProvider
            rng.GetBytes(salt)
        End Using
        Using aes As Aes = createAes(password, salt), file As New FileStream(fileName, FileMode.Create)
            ' The IV is random for each file and is written right after the salt, so every file
            ' starts with a 32-byte plain header before the ciphertext.
            aes.GenerateIV()
            file.Write(salt, 0, salt.Length)
            file.Write(aes.IV, 0, aes.IV.Length)
            ' Ending this Using flushes the final padded block and closes the file; if the
            ' CryptoStream were left open, the ciphertext would be cut short.
            Using crypto As New CryptoStream(file, aes.CreateEncryptor(), CryptoStreamMode.Write)
                root.Save(crypto)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' SaveAsWithCrypto で保存したファイルを読み、DeviceList にする。
    ''' パスワードが違うか読めないファイルなら False (DeviceList は変えない)。
    ''' </summary>
    Public Function LoadWithCrypto(ByVal fileName As String, ByVal password As String) As Boolean
        Try
            Using file As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                Dim salt(SALT_SIZE - 1) As Byte
                ' The IV is fixed at 16 bytes, the AES block size, to match what SaveAsWithCrypto
                ' writes after the salt.
                Dim iv(15) As Byte
                ' A file shorter than the 32-byte header returns False here without trying to
                ' decrypt.
                If file.Read(salt, 0, salt.Length) <> salt.Length OrElse file.Read(iv, 0, iv.Length) <> iv.Length Then
                    Return False
                End If
                Using aes As Aes = createAes(password, salt)
                    aes.IV = iv
                    Using crypto As New CryptoStream(file, aes.CreateDecryptor(), CryptoStreamMode.Read)
                        Dim list As New List(Of Bean)
                        ' With a wrong password, the padding check or the XML parse usually
                        ' throws, and the Catch turns that into False.
                        For Each e As XElement In XElement.Load(crypto).Elements("Bean")
                            list.Add(Bean.FromXml(e))
                        Next
                        ' The list is replaced only after every Bean has parsed, so a failure
                        ' partway through leaves the previous DeviceList unchanged.
                        m_DeviceList = list
                    End Using
                End Using
            End Using
            Return True
        Catch ex As Exception
            ' 復号できない (パスワード違い), XML でない, ファイルが読めない
            Return False
        End Try
    End Function

    ''' <summary>
    ''' PBKDF2 (Rfc2898DeriveBytes) with ITERATIONS rounds stretches the password into a 32-byte
    ''' key, which selects AES-256; the caller owns the returned Aes and must dispose it.
    ''' </summary>
    Private Shared Function createAes(ByVal password As String, ByVal salt As Byte()) As Aes
        Dim aes As Aes = Aes.Create()
        Using key As New Rfc2898DeriveBytes(password, salt, ITERATIONS)
            aes.Key = key.GetBytes(32)
        End Using
        Return aes
    End Function

End Class

End Namespace
