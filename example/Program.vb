''' <summary>
''' Builds a grid whose columns come from clsucConsultation and binds it to today's whole queue. The
''' arguments default to "tc", database type "0" and an empty key.
''' </summary>
Module Program
    ''' <summary>Shows today's whole queue: Example.exe [language] [database type] [encryption key]</summary>
    Sub Main(ByVal args As String())
        Dim lang = If(args.Length > 0, args(0), "tc")
        Dim dbType = If(args.Length > 1, args(1), "0")
        Dim consult As New clsucConsultation(lang, 0, dbType) With {.encryptKey = If(args.Length > 2, args(2), "")}
        ' With AutoGenerateColumns off, the grid shows only the columns added on the next line.
        Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False}
        consult.AdducConsultListColumns(grid)
        ' The fourth argument, 1, asks for every row of today, whatever the staff or doctor.
        grid.DataSource = consult.RefreshConsultList("", "", "", 1, dbType, "").DataView
        Dim form As New Form With {.Text = "Consultation queue", .Width = 1100, .Height = 300}
        form.Controls.Add(grid)
        Application.Run(form)
    End Sub
End Module
