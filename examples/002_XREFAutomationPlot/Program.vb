' Example: the calling program's part for the plot dialog. It opens frmPlotUtility on the folder
' and workbook given on the command line. The dialog hides itself while it plots; the stop
' delegate shows it again with its result.
Imports XREF_AutomationPlot

Module Program
    Sub Main(args As String())
        Dim dialog As frmPlotUtility = Nothing
        dialog = New frmPlotUtility(args(0), If(args.Length > 1, args(1), ""),
                                    Sub() Console.WriteLine("Plotting started"),
                                    Sub()
                                        Console.WriteLine("Plotting finished")
                                        dialog.Show()
                                    End Sub)
        Application.Run(dialog)
    End Sub
End Module
