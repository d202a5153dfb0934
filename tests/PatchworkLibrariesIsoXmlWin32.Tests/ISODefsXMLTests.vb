''' <summary>
''' Tests ISODefsXML end to end by writing XML text into a fresh temporary folder, loading it, and
''' checking the parsed ISO11783_TaskData model. Folder creates the files, Read loads and parses
''' them, and Dump serializes a model so two models can be compared as text. Each test follows the
''' order the class needs: LoadXMLFile must succeed before ReadISO11783_TaskData fills the model,
''' and WriteDefsToFile writes whatever the model holds. The cases cover loading, every top-level
''' record kind with its children, records appended from XFR-referenced files, writing and escaping,
''' nesting levels, and loading again after ReleaseXMLFile.
''' </summary>
Public Class ISODefsXMLTests
    ''' <summary>
    ''' Minimal root without the task controller attributes, so a test can put records between Head
    ''' and Tail and still get a well-formed file.
    ''' </summary>
    Private Const Head As String = "<ISO11783_TaskData VersionMajor=""4"" VersionMinor=""3"" ManagementSoftwareManufacturer=""FMIS"" ManagementSoftwareVersion=""1.0"" DataTransferOrigin=""1"">"
    Private Const Tail As String = "</ISO11783_TaskData>"

    ' One record of every top-level kind, with the nested children each reader handles.
    Private Const Full As String = "<ISO11783_TaskData VersionMajor=""4"" VersionMinor=""3"" ManagementSoftwareManufacturer=""FMIS"" ManagementSoftwareVersion=""1.0"" TaskControllerManufacturer=""TC"" TaskControllerVersion=""2.0"" DataTransferOrigin=""1"">
<CCT A=""CCT1"" B=""Weeds"" C=""2"" D=""CCG1""><CCL A=""CCL1"" B=""Few""/></CCT>
<CCG A=""CCG1"" B=""Notes""/>
<CLD A=""CLD1"" B=""7""><CRG A=""0"" B=""10"" C=""3""/></CLD>
<CTP A=""CTP1"" B=""Wheat""><CVT A=""CVT1"" B=""Winter""/></CTP>
<CPC A=""CPC1"" B=""Sowing""><OTR A=""OTQ1""/></CPC>
<CTR A=""CTR1"" B=""Smith &amp; Sons"" C=""Ann"" M=""ann@example.org""/>
<FRM A=""FRM1"" B=""North"" I=""CTR1""/>
<DVC A=""DVC-1"" B=""Sprayer"" D=""A000860000000000"" F=""FF00"" G=""FF01"">
<DET A=""DET-1"" B=""1"" C=""1"" D=""Boom"" E=""0"" F=""0""><DOR A=""2""/></DET>
<DPD A=""2"" B=""0001"" C=""1"" D=""8"" F=""3""/><DPT A=""4"" B=""0043"" C=""1200""/><DVP A=""3"" B=""0"" C=""0.01"" D=""2"" E=""l/ha""/>
</DVC>
<OTQ A=""OTQ1"" B=""Drilling""/>
<PFD A=""PFD1"" C=""Home"" D=""12000"" E=""CTR1"">
<PLN A=""1"" B=""Edge""><LSG A=""1""><PNT A=""2"" C=""52.1"" D=""7.3""/></LSG></PLN>
<LSG A=""5"" B=""Track""><PNT A=""2"" C=""52.2"" D=""7.4""/></LSG>
<PNT A=""2"" B=""Gate"" C=""52.3"" D=""7.5""/>
</PFD>
<PDT A=""PDT1"" B=""Urea"" C=""PGP1""/>
<PGP A=""PGP1"" B=""Fertiliser""/>
<TSK A=""TSK1"" B=""Spread"" C=""CTR1"" E=""PFD1"" G=""1"">
<TZN A=""1"" B=""Zone""><PLN A=""2""><LSG A=""1""><PNT A=""2"" C=""52.4"" D=""7.6""/></LSG></PLN><PDV A=""0001"" B=""100""><PDV A=""0006"" B=""50""/></PDV></TZN>
<TIM A=""2026-01-01T08:00:00"" D=""4""><PTN A=""52.1"" B=""7.3""/><DLV A=""0001"" B=""100"" C=""DET-1""/></TIM>
<OTP A=""CPC1"" B=""OTQ1""/>
<WAN A=""WKR1""><ASP A=""2026-01-01T08:00:00"" D=""1""><PTN A=""52.5"" B=""7.7"" D=""1""/></ASP></WAN>
<DAN A=""A000860000000000"" C=""DVC-1""><ASP D=""2""/></DAN>
<CNN A=""DVC-1"" B=""DET-1"" C=""DVC-2"" D=""DET-2""/>
<PAN A=""PDT1"" C=""5000""><ASP D=""3""/></PAN>
<DLT A=""0001"" B=""31"" D=""1000""/>
<CAN C=""Wet corner""><ASP D=""4""/></CAN>
<TLG A=""TLG00001"" C=""1""><TIM A=""2026-01-01T09:00:00"" D=""4""/></TLG>
<GRD A=""52"" B=""7"" C=""0.1"" D=""0.2"" E=""10"" F=""20"" G=""GRD00001"" I=""1""/>
</TSK>
<VPN A=""VPN1"" B=""0"" C=""0.01"" D=""2"" E=""l/ha""/>
<WKR A=""WKR1"" B=""Driver"" C=""Bob""/>
</ISO11783_TaskData>"

    ' Writes each (name, content) pair into a new folder and returns its path with a trailing separator.
    Private Shared Function Folder(ParamArray files As String()) As String
        ' The GUID in "N" format is 32 hex digits with no dashes, so every call gets its own
        ' folder. The extra "data" level leaves a parent inside that unique folder, where the
        ' sibling "dataX" can be created without touching the shared temp path.
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "data") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(dir)
        ' Arguments come in pairs: files(i) is the file name and files(i + 1) is its content. With
        ' no arguments the loop does not run, and the result is an empty folder for the tests that
        ' only write.
        For i As Integer = 0 To files.Length - 1 Step 2
            ' Plain concatenation works because dir already ends with a separator.
            File.WriteAllText(dir & files(i), files(i + 1))
        Next
        Return dir
    End Function

    ''' <summary>
    ''' Asserting on the load makes a bad fixture fail here rather than later on an empty model.
    ''' </summary>
    Private Shared Function Read(dir As String, Optional name As String = "TASKDATA.XML") As ISODefsXML
        Dim defs As New ISODefsXML
        Assert.True(defs.LoadXMLFile(dir, name))
        defs.ReadISO11783_TaskData()
        Return defs
    End Function

    ''' <summary>
    ''' Serializing both models with the same XmlSerializer turns every public property into text,
    ''' so one string comparison checks the whole model.
    ''' </summary>
    Private Shared Function Dump(data As ISO11783_TaskData) As String
        Dim sw As New StringWriter
        Dim serializer As New XmlSerializer(GetType(ISO11783_TaskData))
        serializer.Serialize(sw, data)
        Return sw.ToString()
    End Function

    <Fact>
    Public Sub LoadXMLFile_AcceptsGoodFile_RejectsMissingAndMalformed()
        ' BAD.XML leaves CTR unclosed and has no closing root tag, so it cannot be parsed.
        Dim dir As String = Folder("TASKDATA.XML", Head & Tail, "BAD.XML", Head & "<CTR A=""1"">")
        Dim defs As New ISODefsXML
        Assert.True(defs.LoadXMLFile(dir, "TASKDATA.XML"))
        ' The same instance is reused after a successful load, so these checks also show that
        ' later failed loads return False rather than throwing.
        Assert.False(defs.LoadXMLFile(dir, "MISSING.XML"))
        Assert.False(defs.LoadXMLFile(dir, "BAD.XML"))
    End Sub

    <Fact>
    Public Sub ReadISO11783_TaskData_FillsEveryKindWithChildren()
        ' Full holds exactly one record of each kind, so every check below reads index 0.
        Dim d As ISO11783_TaskData = Read(Folder("TASKDATA.XML", Full)).ISO11783_TaskData
        Assert.Equal({"4", "3", "FMIS", "1.0", "TC", "2.0", "1"}, {d.VersionMajor, d.VersionMinor, d.ManagementSoftwareManufacturer, d.ManagementSoftwareVersion, d.TaskControllerManufacturer, d.TaskControllerVersion, d.DataTransferOrigin})
        Assert.Equal("CCG1", d.CodedComments(0).CodedCommentGroupIdRef)
        Assert.Equal("Few", d.CodedComments(0).CodedCommentListValues(0).CodedCommentListValueDesignator)
        Assert.Equal("Notes", d.CodedCommentGroups(0).CodedCommentGroupDesignator)
        Assert.Equal("3", d.ColourLegends(0).ColourRanges(0).Colour)
        Assert.Equal("Winter", d.CropTypes(0).CropVarieties(0).CropVarietyDesignator)
        Assert.Equal("OTQ1", d.CulturePractices(0).OperationTechniqueReferences(0).OperationTechniqueIdRef)
        ' The &amp; entity in the source must come back as a single "&".
        Assert.Equal({"Smith & Sons", "Ann", "ann@example.org"}, {d.Customers(0).CustomerDesignator, d.Customers(0).CustomerFirstName, d.Customers(0).CustomerEMail})
        Assert.Equal("CTR1", d.Farms(0).CustomeridRef)
        Dim dvc As Device = d.Devices(0)
        Assert.Equal({"A000860000000000", "FF00", "FF01"}, {dvc.WorkingSetMasterName, dvc.DeviceStructureLabel, dvc.DeviceLocalizationLabel})
        Assert.Equal({"Boom", "2"}, {dvc.DeviceElements(0).DeviceElementDesignator, dvc.DeviceElements(0).DeviceObjectReferences(0).DeviceObjectId})
        Assert.Equal({"8", "3"}, {dvc.DeviceProcessData(0).DeviceProcessDataTriggerMethods, dvc.DeviceProcessData(0).DeviceValuePresentationObjectId})
        Assert.Equal("1200", dvc.DeviceProperties(0).DevicePropertyValue)
        Assert.Equal("l/ha", dvc.DeviceValuePresentations(0).UnitDesignator)
        Assert.Equal("Drilling", d.OperationTechniques(0).OperationTechniqueDesignator)
        Dim pfd As Partfield = d.Partfields(0)
        Assert.Equal({"Home", "12000", "CTR1"}, {pfd.PartfieldDesignator, pfd.PartfieldArea, pfd.CustomerIdRef})
        ' Points at three depths: inside a polygon's linestring, inside a partfield linestring,
        ' and directly under the partfield.
        Assert.Equal({"52.1", "52.2", "Gate"}, {pfd.Polygons(0).Linestrings(0).Points(0).PositionNorth, pfd.Linestrings(0).Points(0).PositionNorth, pfd.Points(0).PointDesignator})
        Assert.Equal("PGP1", d.Products(0).ProductGroupIdRef)
        Assert.Equal("Fertiliser", d.ProductGroups(0).ProductGroupDesignator)
        Dim tsk As Task = d.Tasks(0)
        Assert.Equal({"Spread", "PFD1", "1"}, {tsk.TaskDesignator, tsk.PartfieldIdRef, tsk.TaskStatus})
        Assert.Equal("7.6", tsk.TreatmentZones(0).Polygons(0).Linestrings(0).Points(0).PositionEast)
        ' A PDV nested in another PDV is read into ProcessDataVariableChildren, one level below
        ' the TZN's own list.
        Assert.Equal("0006", tsk.TreatmentZones(0).ProcessDataVariables(0).ProcessDataVariableChildren(0).ProcessDataDDI)
        Assert.Equal({"7.3", "DET-1"}, {tsk.Times(0).Postions(0).PositionEast, tsk.Times(0).DataLogValues(0).DeviceElementIdRef})
        Assert.Equal("OTQ1", tsk.OperTechPractices(0).OperationTechniqueIdRef)
        Assert.Equal({"WKR1", "52.5"}, {tsk.WorkerAllocations(0).WorkerIdRef, tsk.WorkerAllocations(0).AllocationStamps(0).Positions(0).PositionNorth})
        Assert.Equal({"DVC-1", "2"}, {tsk.DeviceAllocations(0).DeviceIdRef, tsk.DeviceAllocations(0).AllocationStamps(0).Type})
        Assert.Equal("DET-2", tsk.Connections(0).DeviceElementIdRef_1)
        Assert.Equal({"5000", "3"}, {tsk.ProductAllocations(0).AmountValue, tsk.ProductAllocations(0).AllocationStamps(0).Type})
        Assert.Equal("1000", tsk.DataLogTriggers(0).DataLogTimeInterval)
        Assert.Equal({"Wet corner", "4"}, {tsk.CommentAllocations(0).FreeCommentText, tsk.CommentAllocations(0).AllocationStamps(0).Type})
        Assert.Equal({"TLG00001", "2026-01-01T09:00:00"}, {tsk.TimeLogs(0).FileName, tsk.TimeLogs(0).Times(0).Start})
        Assert.Equal({"20", "GRD00001"}, {tsk.Grids(0).GridMaximumRow, tsk.Grids(0).Filename})
        Assert.Equal("0.01", d.ValuePresentations(0).Scale)
        Assert.Equal("Bob", d.Workers(0).WorkerFirstName)
    End Sub

    <Fact>
    Public Sub ReadISO11783_TaskData_AppendsExternalFiles_SkipsPathsOutsideFolder()
        ' The first XFR resolves from dir through CTR\..\..\dataX\CTR00008 to
        ' <temp>\<guid>\dataX\CTR00008.xml. That path starts with the same characters as the
        ' "data" folder but lies outside it.
        Dim dir As String = Folder("TASKDATA.XML", Head & "<CTR A=""CTR1"" B=""Inline""/>" &
                                   "<XFR A=""CTR/../../dataX/CTR00008"" B=""1""/>" &
                                   "<XFR A=""CTR00001"" B=""1""/><XFR A=""WKR00001"" B=""1""/>" & Tail,
                                   "CTR00001.xml", "<XFC><CTR A=""CTR2"" B=""First""/><CTR A=""CTR3"" B=""Second""/></XFC>",
                                   "WKR00001.xml", "<XFC><WKR A=""WKR1"" B=""Driver""/></XFC>")
        ' A good file in a sibling folder whose name starts with the folder's: only the folder check keeps it out.
        Directory.CreateDirectory(dir & "CTR")
        ' dir ends in "data" plus a separator, so this creates "dataX" beside "data" inside the
        ' unique GUID folder.
        Directory.CreateDirectory(dir & "../dataX")
        File.WriteAllText(dir & "../dataX/CTR00008.xml", "<XFC><CTR A=""CTR8"" B=""Sibling""/></XFC>")
        Dim d As ISO11783_TaskData = Read(dir).ISO11783_TaskData
        ' The inline customer comes first, then the external file's records in file order, which
        ' shows each XFR name is read with ".xml" appended. CTR8 must be absent.
        Assert.Equal({"CTR1", "CTR2", "CTR3"}, d.Customers.Select(Function(c) c.CustomerId))
        ' No WKR is inline, so the whole Workers array comes from the external file.
        Assert.Equal("WKR1", d.Workers.Single().WorkerId)
    End Sub

    <Fact>
    Public Sub ReadISO11783_TaskData_AppendsDevicesFromExternalDvcFile()
        Dim dir As String = Folder("TASKDATA.XML", Head & "<DVC A=""DVC-1"" D=""A0"" F=""F1"" G=""G1""/><XFR A=""DVC00001"" B=""1""/>" & Tail,
                                   "DVC00001.xml", "<XFC><DVC A=""DVC-2"" D=""A1"" F=""F2"" G=""G2""><DET A=""DET-1"" B=""1"" C=""1"" E=""0"" F=""0""/></DVC></XFC>")
        Dim devices As Device() = Read(dir).ISO11783_TaskData.Devices
        Assert.Equal({"DVC-1", "DVC-2"}, devices.Select(Function(x) x.DeviceId))
        ' Children of an externally loaded device, here its DET, are kept just as they are for
        ' inline devices.
        Assert.Equal("DET-1", devices(1).DeviceElements.Single().DeviceElementId)
    End Sub

    <Fact>
    Public Sub WriteDefsToFile_RoundTripGivesSameModel()
        Dim dir As String = Folder("TASKDATA.XML", Full)
        Dim first As ISODefsXML = Read(dir)
        first.WriteDefsToFile(dir & "OUT.XML")
        ' Loading the written file must rebuild a model identical to the first, down to every
        ' nested child in Full.
        Assert.Equal(Dump(first.ISO11783_TaskData), Dump(Read(dir, "OUT.XML").ISO11783_TaskData))
    End Sub

    <Fact>
    Public Sub WriteDefsToFile_WritesModelFilledInCode()
        Dim dir As String = Folder()
        ' A new ISODefsXML already holds a non-null ISO11783_TaskData, so properties can be set
        ' without loading anything.
        Dim defs As New ISODefsXML
        defs.ISO11783_TaskData.VersionMajor = "4"
        defs.ISO11783_TaskData.Workers = {New Worker With {.WorkerId = "WKR1", .WorkerDesignator = "Driver"}}
        defs.WriteDefsToFile(dir & "OUT.XML")
        Dim d As ISO11783_TaskData = Read(dir, "OUT.XML").ISO11783_TaskData
        Assert.Equal("4", d.VersionMajor)
        Assert.Equal("Driver", d.Workers.Single().WorkerDesignator)
    End Sub

    <Fact>
    Public Sub WriteDefsToFile_EscapesRootAndPartfieldPoint()
        Dim dir As String = Folder()
        Dim defs As New ISODefsXML
        ' The value contains &, <, > and a double quote. All of them must survive writing and
        ' reading unchanged in both the root attribute and the partfield point.
        defs.ISO11783_TaskData.ManagementSoftwareManufacturer = "Smith & <Co> ""X"""
        Dim point As New Point With {.PointType = "2", .PointDesignator = "gate <1> & ""A""", .PositionNorth = "52<", .PositionEast = "7.3"}
        defs.ISO11783_TaskData.Partfields = {New Partfield With {.PartfieldId = "PFD1", .Points = {point}}}
        defs.WriteDefsToFile(dir & "OUT.XML")
        Dim d As ISO11783_TaskData = Read(dir, "OUT.XML").ISO11783_TaskData
        Dim back As Point = d.Partfields(0).Points.Single()
        Assert.Equal({point.PointDesignator, point.PositionNorth, "Smith & <Co> ""X"""}, {back.PointDesignator, back.PositionNorth, d.ManagementSoftwareManufacturer})
    End Sub

    <Fact>
    Public Sub GetStructureLevels_RecordsAttributesWithNestingLevel()
        Dim defs As ISODefsXML = Read(Folder("TASKDATA.XML", Head & "<TSK A=""TSK1"" G=""1""><TIM A=""T0"" D=""4""><PTN A=""52.1"" B=""7.3""/></TIM></TSK>" & Tail))
        ' Each tuple is formatted as "level name attribute=value", so one string checks both the
        ' nesting depth and the attribute.
        Dim found As List(Of String) = defs.GetStructureLevels().Select(Function(s) $"{s.structLevel} {s.structName} {s.attribName}={s.attribValue}").ToList()
        ' Levels count from the root: ISO11783_TaskData 0, TSK 1, TIM 2, PTN 3.
        Assert.Contains("0 ISO11783_TaskData VersionMajor=4", found)
        Assert.Contains("1 TSK A=TSK1", found)
        Assert.Contains("2 TIM D=4", found)
        Assert.Contains("3 PTN B=7.3", found)
        ' TSK has no B attribute in the input, so no entry should be made for it.
        Assert.DoesNotContain(found, Function(s) s.StartsWith("1 TSK B"))
    End Sub

    <Fact>
    Public Sub LoadXMLFile_AfterReleaseLoadsNextFile()
        Dim dir As String = Folder("TASKDATA.XML", Head & "<WKR A=""WKR1"" B=""One""/>" & Tail, "NEXT.XML", Head & "<WKR A=""WKR2"" B=""Two""/>" & Tail)
        Dim defs As ISODefsXML = Read(dir)
        ' The first file is released before the same instance loads NEXT.XML.
        defs.ReleaseXMLFile()
        Assert.True(defs.LoadXMLFile(dir, "NEXT.XML"))
        defs.ReadISO11783_TaskData()
        ' Single() shows the second read replaces Workers with WKR2 alone rather than appending to
        ' WKR1.
        Assert.Equal("WKR2", defs.ISO11783_TaskData.Workers.Single().WorkerId)
    End Sub
End Class
