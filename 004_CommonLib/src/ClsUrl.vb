Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Wraps one address string and derives from it a full URL, several host forms and favicon
''' addresses, then loads the favicon either from a file cache in MapIcons or over the web. Most
''' derived properties recompute from StartUrl on every read, so StartUrl must be set and non-null
''' before they are used.
''' </summary>
Public Class ClsUrl
    Private _IconLocation As String
    Public Property IconLocation() As String
        Get
            Return _IconLocation
        End Get
        Set(ByVal value As String)
            _IconLocation = value
        End Set
    End Property
    Private _StartUrl As String
    Public Property StartUrl() As String
        Get
            Return _StartUrl
        End Get
        Set(ByVal value As String)
            _StartUrl = value
        End Set
    End Property
    Private _UrlLong As String
    Public Property UrlLong() As String
        Get
            If Not StartUrl.ToLower.StartsWith("http://") And Not StartUrl.ToLower.StartsWith("https://") Then
                _UrlLong = "http://" & StartUrl
            Else
                _UrlLong = StartUrl
            End If
            Return _UrlLong
        End Get
        Set(ByVal value As String)
            _UrlLong = value
        End Set
    End Property
    Function isURl() As Boolean

        If InStr(StartUrl.ToString.ToUpper, "WWW.") <> 0 And InStr(1, StartUrl, "\") = 0 Then
            Return True
        End If
        If StartUrl.ToUpper.StartsWith("HTTP") Then Return True
        If Path.GetExtension(StartUrl.ToString).ToUpper = ".HTML" Then Return True
        Return False


    End Function
    Private _MapIcons As String
    Public Property MapIcons() As String
        Get
            Return _MapIcons
        End Get
        Set(ByVal value As String)
            _MapIcons = value
        End Set
    End Property
    ''' <summary>
    ''' Only the two backing fields are set here, and everything else is derived on later reads.
    ''' </summary>
    Public Sub New(ByVal url As String, ByVal _MapSave As String)
        _StartUrl = url
        _MapIcons = _MapSave
    End Sub
    Private _NameNaked As String
    Public Property NameNaked() As String
        Get
            _NameNaked = StartUrl

            If _NameNaked.ToUpper.StartsWith("HTTP://WWW.") Then
                _NameNaked = Mid(_NameNaked, Len("HTTP://WWW.") + 1)
            End If
            If _NameNaked.ToUpper.StartsWith("HTTP://") Then
                _NameNaked = Mid(_NameNaked, Len("HTTP://") + 1)
            End If
            If _NameNaked.ToUpper.StartsWith("HTTPS://") Then
                _NameNaked = Mid(_NameNaked, Len("HTTPS://") + 1)
            End If
            If _NameNaked.ToUpper.StartsWith("WWW.") Then
                _NameNaked = Mid(_NameNaked, Len("WWW.") + 1)
            End If


            Return _NameNaked
        End Get
        Set(ByVal value As String)
            _NameNaked = value
        End Set
    End Property
    Private _DomainNameNaked As String
    Public Property DomainNameNaked() As String
        Get
            _DomainNameNaked = DomainName

            If _DomainNameNaked.ToUpper.StartsWith("HTTP://WWW.") Then
                _DomainNameNaked = Mid(_DomainNameNaked, Len("HTTP://WWW.") + 1)
            End If
            If _DomainNameNaked.ToUpper.StartsWith("HTTP://") Then
                _DomainNameNaked = Mid(_DomainNameNaked, Len("HTTP://") + 1)
            End If
            If _DomainNameNaked.ToUpper.StartsWith("WWW.") Then
                _DomainNameNaked = Mid(_DomainNameNaked, Len("WWW.") + 1)
            End If
            Dim sp As Integer
            sp = InStr(1, _DomainNameNaked, "/")
            If sp <> 0 Then
                _DomainNameNaked = Left(_DomainNameNaked, sp - 1)
            End If
            ' Cutting at the last dot keeps any inner dots, so "sub.example.com" becomes
            ' "sub.example".
            sp = InStrRev(_DomainNameNaked, ".")
            If sp <> 0 Then
                _DomainNameNaked = Left(_DomainNameNaked, sp - 1)
            End If
            Return _DomainNameNaked.ToUpper
        End Get
        Set(ByVal value As String)

        End Set
    End Property
    Private _DomainName As String
    Public Property DomainName() As String
        Get
            If Len(UrlLong) > 8 Then
                Dim sp As Integer
                sp = InStr(9, UrlLong, "/")
                If sp <> 0 Then
                    _DomainName = Left(UrlLong, sp - 1)
                Else
                    _DomainName = UrlLong
                End If
            Else
                _DomainName = ""
            End If
            Return _DomainName
        End Get
        Set(ByVal value As String)
            _DomainName = value
        End Set
    End Property
    Private _FavoriteIcon2 As String
    ''' <summary>
    ''' This is the second address getFavIcon() tries, always under /images/ on the same host.
    ''' </summary>
    Public Property FavoriteIcon2() As String
        Get
            _FavoriteIcon2 = DomainName & "/images/favicon.ico"
            Return _FavoriteIcon2
        End Get
        Set(ByVal value As String)
            _FavoriteIcon2 = value
        End Set
    End Property
    Private _FavoriteIcon As String
    Public Property FavoriteIcon() As String
        Get

            ' In Visual Basic, an IconLocation of Nothing compares equal to "", so it also takes
            ' the default /favicon.ico branch.
            If Not IconLocation = "" Then
                If IconLocation.ToUpper.StartsWith("HTTP") Then
                    _FavoriteIcon = IconLocation
                Else
                    If Not Left(IconLocation, 1) = "/" Then
                        IconLocation = "/" & IconLocation
                    End If
                    _FavoriteIcon = DomainName & IconLocation
                End If
            Else
                _FavoriteIcon = DomainName + "/favicon.ico"
            End If
            Return _FavoriteIcon
        End Get
        Set(ByVal value As String)
            _FavoriteIcon = value
        End Set
    End Property
    Private _FavoriteIconExist As Boolean
    Public Property FavoriteIconExist() As Boolean
        Get
            Return _FavoriteIconExist
        End Get
        Set(ByVal value As Boolean)
            _FavoriteIconExist = value
        End Set
    End Property


    Private _FavoriteIconImage As System.Windows.Media.Imaging.BitmapImage
    Public Property FavoriteIconImage() As System.Windows.Media.Imaging.BitmapImage
        Get
            Return _FavoriteIconImage
        End Get
        Set(ByVal value As System.Windows.Media.Imaging.BitmapImage)
            _FavoriteIconImage = value
        End Set
    End Property
    Public fileNameSave As String
    ''' <summary>
    ''' Encodes FavoriteIconImage as a single PNG frame at the given path. FavoriteIconImage must
    ''' already hold an image, which getFavIcon(String) sets before getFavIcon() calls this.
    ''' </summary>
    Public Function save(ByVal FileName As String)
        Try
            Dim encoder As System.Windows.Media.Imaging.PngBitmapEncoder = New System.Windows.Media.Imaging.PngBitmapEncoder()
            encoder.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(Me.FavoriteIconImage))
            ' Any error here, including an existing file, is swallowed, leaving no file and no
            ' signal to the caller.
            Dim stream As FileStream = New FileStream(FileName, FileMode.CreateNew)
            encoder.Save(stream)
            stream.Close()
        Catch ex As Exception
        End Try
    End Function
    Private _DomainNameClean As String
    Public Property DomainNameClean()
        Get
            _DomainNameClean = DomainName.Replace(".", "")
            _DomainNameClean = _DomainNameClean.Replace("/", "")
            _DomainNameClean = _DomainNameClean.Replace(":", "")
            _DomainNameClean = _DomainNameClean.Replace("www", "")
            Return _DomainNameClean
        End Get
        Set(ByVal value)
            _DomainNameClean = value
        End Set
    End Property
    ''' <summary>
    ''' Besides the return value, it reports its result through FavoriteIconExist and, on success,
    ''' FavoriteIconImage, which the public getFavIcon() relies on.
    ''' </summary>
    Private Function getFavIcon(ByVal File As String) As Boolean
        Try
            Dim wcI As New Net.WebClient()
            ' Reads the whole file into memory. Any download or decode error lands in the Catch,
            ' and the function returns False.
            Dim imgstream As New MemoryStream(wcI.DownloadData(File))
            Dim b As New System.Windows.Media.Imaging.BitmapImage
            b.BeginInit()
            ' StreamSource can only be assigned between BeginInit and EndInit, and the image is
            ' built from the stream when EndInit runs.
            b.StreamSource = imgstream

            b.EndInit()

            If b Is Nothing Then
                FavoriteIconExist = False
                Exit Function
            End If
            FavoriteIconExist = True
            FavoriteIconImage = b
            Return True
        Catch ex As Exception
            FavoriteIconExist = False
        End Try

    End Function
    ''' <summary>
    ''' Fills FavoriteIconImage and FavoriteIconExist from the cache or the web, and sets
    ''' fileNameSave along the way. Every failure inside ends with FavoriteIconExist set to False
    ''' rather than an exception reaching the caller.
    ''' </summary>
    Public Sub getFavIcon()
        Try
            ' The cache file name comes from DomainNameClean, so all pages on one host share one
            ' icon. An existing cached file skips the download.
            fileNameSave = CommonFunctions.plusbar(MapIcons) + DomainNameClean + ".jpg"

            If IO.File.Exists(fileNameSave) Then
                ' A cached file is loaded as is, without comparing it to the current icon address.
                Dim Image1 As New System.Windows.Media.Imaging.BitmapImage(New Uri(fileNameSave))
                FavoriteIconImage = Image1

                FavoriteIconExist = True
                Exit Sub
            End If
            Dim nofavIcon As Boolean = False
            ' Tries the icon location first, then /images/favicon.ico. Only an image that
            ' downloads and decodes is written to the cache.
            If getFavIcon(FavoriteIcon) Then
                ' Checked first because save opens the file with CreateNew, which fails if the
                ' file exists.
                If Not IO.File.Exists(fileNameSave) Then save(fileNameSave)

                FavoriteIconExist = True

            Else
                ' This branch runs only when the first address fails to download or decode.
                If getFavIcon(FavoriteIcon2) Then

                    FavoriteIconExist = True
                    If Not IO.File.Exists(fileNameSave) Then save(fileNameSave)

                Else
                    FavoriteIconExist = False

                End If
            End If

        Catch ex As Exception
            FavoriteIconExist = False
        End Try

    End Sub

End Class
