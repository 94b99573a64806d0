Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Net.Mail
Imports System.Data.OleDb
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Word
Imports Word = Microsoft.Office.Interop.Word
Imports Microsoft.Office.Interop


Public Module modLibreria
    ''' <summary>
    ''' One instance is shared by the whole project, and TextBoxDecimal.valor converts its text
    ''' through it.
    ''' </summary>
    Public mb As New clsMB() 'variable global que es una instancia de la clase clsMB
End Module
