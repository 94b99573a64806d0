' Lists and adds the repair types assigned to one repair item, which is identified by the repair
' number and correlative given to the constructor. The constructor stores the connection and both
' keys and then builds the grid filtered on them. The add button asks for a type, refuses a type
' the item already has, inserts the new row and reloads the grid.
Imports Libreria

Public Class frmArreglos
    Dim cnx As Libreria.conexion
    ''' <summary>
    ''' These two keys are set only in the constructor and go into every query, so the grid and the
    ''' inserts always refer to the same item.
    ''' </summary>
    Dim reparacion_numero As Integer
    Dim correlativo As Integer

    Private Sub refrescar()
        With grd
            .estructuraBorrar()
            .conexion = cnx
            .modoAsignar(Libreria.mbGrid.modo.esConsulta)

            .colNumeroAdd(cnx.base, "reparaciones_arreglos", "id", "ID", "N0", True, True)
            .colNumeroAdd(cnx.base, "reparaciones_arreglos", "reparacion_numero", "Reparacion_Numero", "N0", True, False)
            .colNumeroAdd(cnx.base, "reparaciones_arreglos", "correlativo", "Correlativo", "N0", True, False)
            .colTextoAdd(cnx.base, "reparaciones_tipos", "descripcion", "Arreglo", True, True)

            ' The left join keeps an assigned row even when its type has no description; with keys
            ' 12 and 3 the filter becomes reparacion_numero=12 and correlativo=3.
            .mostrar("reparaciones_arreglos left join reparaciones_tipos using(reparacion_tipo)", "reparacion_numero=" & reparacion_numero & " and correlativo=" & correlativo, "", "")

        End With
    End Sub

    Public Sub New(ByVal con As Libreria.conexion, ByVal iReparacion_Numero As Integer, ByVal iCorrelativo As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        cnx = con
        reparacion_numero = iReparacion_Numero
        correlativo = iCorrelativo

        refrescar()
    End Sub

    Private Sub botNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles botNuevo.Click
        Dim id_tipoarreglo As Integer = CInt(mb.Valor(cnx.getCombo("Ingrese el Tipo de Arreglo", "Arreglos", "select reparacion_tipo,descripcion from reparaciones_tipos", "Arreglos", "N")))

        ' A zero from the picker is treated as the user cancelling.
        If id_tipoarreglo = 0 Then
            MsgBox("Cancelado por el usuario", MsgBoxStyle.Critical)
            Exit Sub
        End If


        ' A nonzero count means this item already has this type, so a second identical row is not
        ' inserted.
        If cnx.executeScalar("select count(*) from reparaciones_arreglos where reparacion_numero=" & reparacion_numero & " and correlativo=" & correlativo _
       & " and reparacion_tipo=" & id_tipoarreglo) <> 0 Then
            MsgBox("Arreglo ya ha sido asignado", MsgBoxStyle.Critical)
            Exit Sub
        End If


        If Not cnx.executeNonQuery("insert into reparaciones_arreglos set reparacion_numero=" & reparacion_numero _
        & ",correlativo=" & correlativo _
        & ",reparacion_tipo=" & id_tipoarreglo) Then

        End If

        ' The grid reloads whether or not the insert reported success.
        grd.refrescar()
    End Sub
End Class
