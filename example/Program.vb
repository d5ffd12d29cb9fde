''' <summary>
''' Builds one in-memory DataSet15 with two students, two inventory books, one loan and one return,
''' then looks the loan up by its number, prints every row of each table, and writes the whole data
''' set as XML to the console. The loan row is not linked to the student or book rows; it gets
''' copies of their field values, and the return row gets copies of the loan's values. That is why
''' each row must be added before the row that reads from it. Every key number is left for its table
''' to assign.
''' </summary>
Module Program
    Sub Main()
        Dim biblioteca As New DataSet15()
        Dim ana = biblioteca.T_Alumnos.AddT_AlumnosRow("2026", "Ana Rojas", "RNE-101", "Media", "3", "A", "Marta", "2026-03-02")
        biblioteca.T_Alumnos.AddT_AlumnosRow("2026", "Luis Vera", "RNE-102", "Tecnica", "4", "B", "Marta", "2026-03-03")
        Dim libro = biblioteca.T_Inventario.AddT_InventarioRow("2026", "Rayuela", "Julio Cortazar", "Sudamericana", "3", "Lengua", "L-7", "Media", "3", "A", "Marta", "2026-03-01")
        biblioteca.T_Inventario.AddT_InventarioRow("2026", "Ficciones", "Jorge Luis Borges", "Sur", "5", "Lengua", "L-1", "Tecnica", "4", "B", "Marta", "2026-03-01")

        ' The loan's student and book fields are copied one value at a time, and No_Prestamo is
        ' not passed in. The table numbers the loan itself, starting at 0 as the tests show.
        Dim prestamo = biblioteca.T_Prestamos.AddT_PrestamosRow(ana.Anio_Electivo, ana.Nombre_del_Alumno, ana.RNE_del_Alumno, ana.Modalidad, ana.Curso, ana.Seccion,
            libro.Codigo_del_Libro, libro.Nombre_del_Libro, libro.Nombre_del_Autor, libro.Editorial, libro.Materia, "Marta", "2026-04-10")
        ' AddT_EntregasRow takes the student's RNE after Seccion, while AddT_PrestamosRow takes it
        ' right after the name. Arguments passed in loan order would store swapped strings without
        ' any error, since every field is text.
        biblioteca.T_Entregas.AddT_EntregasRow(prestamo.Anio_Electivo, prestamo.Nombre_del_Alumno, prestamo.Modalidad, prestamo.Curso, prestamo.Seccion, prestamo.RNE_del_Alumno,
            prestamo.Codigo_del_Libro, prestamo.Nombre_del_Libro, prestamo.Nombre_del_Autor, prestamo.Editorial, prestamo.Materia, "Pedro", "2026-04-24")

        ' The table looks the loan up by its primary key and returns that same loan row. It would
        ' return Nothing if no loan had that number.
        Dim encontrado = biblioteca.T_Prestamos.FindByNo_Prestamo(prestamo.No_Prestamo)
        Console.WriteLine("Found loan {0}: {1} has {2}", encontrado.No_Prestamo, encontrado.Nombre_del_Alumno, encontrado.Nombre_del_Libro)

        For Each alumno As DataSet15.T_AlumnosRow In biblioteca.T_Alumnos
            ' Curso and Seccion print with no space between them, so "3" and "A" show as "3A".
            Console.WriteLine("Student {0}: {1} ({2}), {3} {4}{5}", alumno.No_Registro, alumno.Nombre_del_Alumno, alumno.RNE_del_Alumno, alumno.Modalidad, alumno.Curso, alumno.Seccion)
        Next
        For Each ejemplar As DataSet15.T_InventarioRow In biblioteca.T_Inventario
            Console.WriteLine("Book {0}: {1} by {2} [{3}], {4} copies", ejemplar.No_Registro, ejemplar.Nombre_del_Libro, ejemplar.Nombre_del_Autor, ejemplar.Codigo_del_Libro, ejemplar.Cantidad)
        Next
        For Each fila As DataSet15.T_PrestamosRow In biblioteca.T_Prestamos
            Console.WriteLine("Loan {0}: {1} to {2}, lent by {3} on {4}", fila.No_Prestamo, fila.Nombre_del_Libro, fila.Nombre_del_Alumno, fila.Entregado_por, fila.Fecha_de_Prestamo)
        Next
        For Each entrega As DataSet15.T_EntregasRow In biblioteca.T_Entregas
            Console.WriteLine("Return {0}: {1} from {2}, received by {3} on {4}", entrega.No_Entrega, entrega.Nombre_del_Libro, entrega.Nombre_del_Alumno, entrega.Recibido_por, entrega.Fecha_de_Entrega)
        Next

        ' WriteSchema puts the table and column definitions in front of the rows, so a reader can
        ' rebuild the same tables from the output alone.
        biblioteca.WriteXml(Console.Out, XmlWriteMode.WriteSchema)
    End Sub
End Module
