' Stands in for the Scripting Runtime's FileSystemObject (COM ProgId "Scripting.FileSystemObject"),
' as 001_Libreria/src/clsMB.vb reaches it late-bound through CreateObject in file2String and
' string2File: OpenTextFile(path, 1, 0), CreateTextFile(path, True), ReadAll, Write, Close.
' There is no COM under Mono: there, Interaction.CreateObject looks through the .dll/.exe files of
' the program's folder for a class whose ProgId attribute (or else full name) is the ProgId, so
' this class is found when stubs.dll sits beside the program. Real files, ANSI text (Latin-1).
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Scripting

    <ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject
        ' IOMode: 1 reading, 2 writing (emptied first), 8 appending; Create: make a missing file.
        Public Function OpenTextFile(ByVal FileName As String, Optional ByVal IOMode As Integer = 1,
                                     Optional ByVal Create As Boolean = False) As TextStream
            Dim sRuta As String = Stubs.Ajustes.Ruta(FileName)
            If Not Create AndAlso Not File.Exists(sRuta) Then Throw New FileNotFoundException("Archivo no encontrado: " & FileName, FileName)
            Select Case IOMode
                Case 1 : Return New TextStream(New StreamReader(New FileStream(sRuta, FileMode.OpenOrCreate, FileAccess.Read, FileShare.ReadWrite), Stubs.Ajustes.Ansi, False))
                Case 2 : Return New TextStream(New StreamWriter(New FileStream(sRuta, FileMode.Create, FileAccess.Write), Stubs.Ajustes.Ansi))
                Case 8 : Return New TextStream(New StreamWriter(New FileStream(sRuta, FileMode.Append, FileAccess.Write), Stubs.Ajustes.Ansi))
                Case Else : Throw New ArgumentException("IOMode no válido: " & IOMode)
            End Select
        End Function

        Public Function CreateTextFile(ByVal FileName As String, Optional ByVal Overwrite As Boolean = True) As TextStream
            Dim modo As FileMode = If(Overwrite, FileMode.Create, FileMode.CreateNew)
            Return New TextStream(New StreamWriter(New FileStream(Stubs.Ajustes.Ruta(FileName), modo, FileAccess.Write), Stubs.Ajustes.Ansi))
        End Function
    End Class

    Public Class TextStream
        Private ReadOnly lector As TextReader
        Private ReadOnly escritor As TextWriter

        Friend Sub New(ByVal r As TextReader)
            lector = r
        End Sub
        Friend Sub New(ByVal w As TextWriter)
            escritor = w
        End Sub

        Public Function ReadAll() As String
            If lector Is Nothing Then Throw New IOException("Archivo abierto para escribir")
            Return lector.ReadToEnd()
        End Function

        Public Sub Write(ByVal Text As String)
            If escritor Is Nothing Then Throw New IOException("Archivo abierto para leer")
            escritor.Write(Text)
        End Sub

        Public Sub Close()
            If lector IsNot Nothing Then lector.Dispose()
            If escritor IsNot Nothing Then escritor.Dispose()
        End Sub
    End Class
End Namespace
