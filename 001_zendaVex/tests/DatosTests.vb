Imports System.Text
Imports ClosedXML.Excel
Imports zendaVex.Utilidades

Public Class DatosTests

    ''' <summary>
    ''' The three public properties give the three exported columns, in declaration order and under
    ''' their own names; Importe is nullable so a row can leave that cell empty.
    ''' </summary>
    Public Class Fila
        Public Property Id As Integer
        Public Property Nombre As String
        Public Property Importe As Decimal?
    End Class

    <Fact>
    Public Sub DiseñoRejillas_IdaYVuelta()
        ' As the containers store a screen's grid layouts and read them back.
        Dim d As New DiseñoRejillas With {.Version = "2"}
        ' Diseño holds raw bytes; this layout sets its own Version while the second leaves it
        ' unset.
        d.Rejillas.Add(New DiseñoRejilla With {.Nombre = "gcLineas", .Version = "1", .Diseño = {1, 2, 3}})
        d.Rejillas.Add(New DiseñoRejilla With {.Nombre = "tsRejilla-2", .Diseño = Encoding.UTF8.GetBytes("<XtraSerializer/>")})
        ' The serialized text goes to UTF-16 bytes and is decoded the same way below, as a stored
        ' blob would be.
        Dim blob = Encoding.Unicode.GetBytes(norbeno.Utilidades.Serializar(d))

        Dim l As DiseñoRejillas = norbeno.Utilidades.deserializar(Encoding.Unicode.GetString(blob), GetType(DiseñoRejillas))
        Assert.Equal("2", l.Version)
        ' The list order must survive the round trip, and the positional read of Rejillas(1)
        ' further down relies on it.
        Assert.Equal({"gcLineas", "tsRejilla-2"}, l.Rejillas.Select(Function(r) r.Nombre))
        Assert.Equal(New Byte() {1, 2, 3}, l.Rejillas.First(Function(r) r.Nombre = "gcLineas").Diseño)
        Assert.Equal("<XtraSerializer/>", Encoding.UTF8.GetString(l.Rejillas(1).Diseño))
    End Sub

    ''' <summary>
    ''' The second row has Nothing for Nombre and Importe, so the export must still write its Id and
    ''' leave the other two cells blank.
    ''' </summary>
    Private Shared ReadOnly Filas As New List(Of Fila) From {
        New Fila With {.Id = 1, .Nombre = "Ana", .Importe = 10.5D},
        New Fila With {.Id = 2, .Nombre = Nothing, .Importe = Nothing}}

    ''' <summary>
    ''' Row 1 must hold exactly the header names. Every later used row must carry the expected Ids
    ''' in column 1, in order, so a missing or extra data row fails.
    ''' </summary>
    Private Shared Sub CompruebaHoja(h As IXLWorksheet, Nombre As String, ParamArray Ids() As Integer)
        Assert.Equal(Nombre, h.Name)
        Assert.Equal({"Id", "Nombre", "Importe"}, h.Row(1).CellsUsed().Select(Function(c) c.GetString()))
        Assert.Equal(Ids, h.RowsUsed().Skip(1).Select(Function(r) r.Cell(1).GetValue(Of Integer)()))
    End Sub

    <Fact>
    Public Sub IEnumerableAExcel_UnaFilaPorElemento()
        Using wb As New XLWorkbook(New MemoryStream(Varias.IEnumerableAExcel(Filas)))
            ' The single sheet is expected to take the element type's name, Fila.
            CompruebaHoja(wb.Worksheets.Single(), "Fila", 1, 2)
            Assert.Equal("Ana", wb.Worksheet(1).Cell(2, 2).GetString())
            ' The Decimal 10.5D must land as a numeric cell, not as text.
            Assert.Equal(XLDataType.Number, wb.Worksheet(1).Cell(2, 3).DataType)
            Assert.Equal(10.5, wb.Worksheet(1).Cell(2, 3).GetDouble())
            Assert.True(wb.Worksheet(1).Cell(3, 3).IsEmpty())
        End Using

        ' A GUID name in the temp folder keeps runs apart, and the Finally deletes the file even
        ' when an assertion fails.
        Dim f = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Try
            Varias.IEnumerableAExcel(Filas, f)
            Using wb As New XLWorkbook(f)
                CompruebaHoja(wb.Worksheet(1), "Fila", 1, 2)
            End Using
        Finally
            File.Delete(f)
        End Try
    End Sub

    <Fact>
    Public Sub ListaIEnumerableAExcel_UnaHojaPorLista()
        Dim datos As New List(Of List(Of Fila)) From {Filas, New List(Of Fila) From {New Fila With {.Id = 7}}}
        ' Sheet names pair with the lists by position: Filas becomes "Clientes" with Ids 1 and 2,
        ' and the one-row list becomes "Bajas" with Id 7.
        Using wb As New XLWorkbook(New MemoryStream(Varias.ListaIEnumerableAExcel(datos, New List(Of String) From {"Clientes", "Bajas"})))
            Assert.Equal(2, wb.Worksheets.Count)
            CompruebaHoja(wb.Worksheet(1), "Clientes", 1, 2)
            CompruebaHoja(wb.Worksheet(2), "Bajas", 7)
        End Using
    End Sub

End Class
