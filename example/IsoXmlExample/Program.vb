''' <summary>
''' Reads a task data file with ISODefsXML, prints how many records of each top-level kind it
''' holds, and writes the model back out.
''' Usage: IsoXmlExample.exe folder filename output
''' </summary>
Module Program
    Function Main(args As String()) As Integer
        If args.Length <> 3 Then
            Console.WriteLine("usage: IsoXmlExample.exe folder filename output")
            Return 2
        End If
        ' LoadXMLFile joins folder and file name as they are, so the folder must end with a separator.
        Dim folder As String = args(0).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim defs As New ISODefsXML
        If Not defs.LoadXMLFile(folder, args(1)) Then
            Console.WriteLine("cannot load " & folder & args(1))
            Return 1
        End If
        defs.ReadISO11783_TaskData()

        Dim d As ISO11783_TaskData = defs.ISO11783_TaskData
        Show("CCT", d.CodedComments)
        Show("CCG", d.CodedCommentGroups)
        Show("CLD", d.ColourLegends)
        Show("CTP", d.CropTypes)
        Show("CPC", d.CulturePractices)
        Show("CTR", d.Customers)
        Show("FRM", d.Farms)
        Show("DVC", d.Devices)
        Show("OTQ", d.OperationTechniques)
        Show("PFD", d.Partfields)
        Show("PDT", d.Products)
        Show("PGP", d.ProductGroups)
        Show("TSK", d.Tasks)
        Show("VPN", d.ValuePresentations)
        Show("WKR", d.Workers)

        defs.WriteDefsToFile(args(2))
        Console.WriteLine("written to " & args(2))
        Return 0
    End Function

    ' A record array is Nothing when the file has no records of that kind.
    Private Sub Show(kind As String, records As Array)
        Console.WriteLine(kind & ": " & If(records Is Nothing, 0, records.Length))
    End Sub
End Module
