' Supplies facts about the running executable and machine: its file name, its folder, its product
' version and a host name. The host name is read from DNS once in the constructor and can be
' replaced through pcHostName. The path properties are recomputed from Application.ExecutablePath
' on every read.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Net
Imports System.Windows.Forms



Public Class clsParametrosAplicacion

    Private sPcHostName As String

    Sub New()
        sPcHostName = Dns.GetHostName()
       
    End Sub

    Public ReadOnly Property exeName() As String
        Get
            Dim strDestinoFullName As String = Nothing

            Dim len As Integer
            Dim strArr() As String = Nothing, elem As String = Nothing
            Dim Ch As Char

            ' Substring keeps the last separator, so the split yields an empty first element. For
            ' "C:\pos\mbcaja.exe" the pieces are "" and "mbcaja.exe", and element 1 is returned.
            len = Application.ExecutablePath.LastIndexOf(IO.Path.DirectorySeparatorChar)

            strDestinoFullName = Application.ExecutablePath.Substring(len)

            Ch = IO.Path.DirectorySeparatorChar
            strArr = strDestinoFullName.Split(Ch)

            elem = strArr(1)

            Return elem

        End Get
    End Property

    Public ReadOnly Property exePath() As String
        Get
            Dim strDestinoFullName As String = Nothing

            Dim len As Integer

            len = Application.ExecutablePath.LastIndexOf(IO.Path.DirectorySeparatorChar)

            strDestinoFullName = Application.ExecutablePath.Substring(0, len)
            Return strDestinoFullName
        End Get
    End Property

    Public ReadOnly Property versionEXE() As String
        Get
            Return System.Windows.Forms.Application.ProductVersion
        End Get
    End Property

    Public Property pcHostName() As String
        Get
            Return sPcHostName
        End Get
        Set(ByVal Value As String)
            sPcHostName = Value
        End Set
    End Property


End Class
