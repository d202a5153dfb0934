' Reads a task-data XML document into the ISO11783_TaskData structure of nested arrays, and writes
' that structure back out as XML text. LoadXMLFile parses the file into xmlDoc.
' ReadISO11783_TaskData then takes the ISO11783_TaskData root element, copies its attributes and
' passes it to one Read method per top-level element code. Each Read method selects direct
' children by a three-letter element name, fills one array slot per match through
' GetAttributeValue and calls the readers for nested elements. ReadExternalFileReferences runs
' last and appends the contents of each referenced XFR file to the same top-level arrays.
' WriteDefsToFile walks the arrays in a fixed order through the Write methods, escaping every
' value and leaving out empty optional attributes, while the shared level counter and
' StructureLevels list record how deep each attribute read was.
Imports System.IO
Imports System.Xml
Imports SECS = System.Security.SecurityElement

''' <summary>
''' Holds one parsed task-data structure per instance, together with the parse state. Reading and
''' writing both go through the public ISO11783_TaskData field, so a caller may change that field
''' between ReadISO11783_TaskData and WriteDefsToFile, and the writers emit the changed values.
''' </summary>
Public Class ISODefsXML
    ''' <summary>
    ''' Only LoadXMLFile sets this, and no method in this class reads it back; WriteDefsToFile takes
    ''' its output name as its own parameter.
    ''' </summary>
    Public filename As String
    ''' <summary>
    ''' Directory prefix set by LoadXMLFile. It is joined by plain string concatenation both to the
    ''' main file name and to each XFR file name, and IsInsideBaseFolder derives the allowed folder
    ''' from it, so it must end with a directory separator. For example, "C:\data\" joined with
    ''' "TASKDATA.XML" gives "C:\data\TASKDATA.XML".
    ''' </summary>
    Public filepath As String

    ''' <summary>
    ''' The structure that every reader fills and every writer reads. ReadISO11783_TaskData replaces
    ''' each top-level array with the result of its reader, and ReadExternalFileReferences then
    ''' enlarges those arrays. A type with no elements in the file is left as Nothing rather than as
    ''' an empty array, and the writers test for Nothing before looping.
    ''' </summary>
    Public ISO11783_TaskData As New ISO11783_TaskData

    'Zum Lesen der Datei im .XML Format
    Private e As String = vbCrLf 'schreibt einen Zeilenumbruch
    ''' <summary>
    ''' Set by ReadISO11783_TaskData to the document element named ISO11783_TaskData. If the
    ''' document root has another name, the selection yields Nothing, the first GetAttributeValue
    ''' call on it raises an exception, and the catch in that method reports it.
    ''' </summary>
    Private rootNode As XmlNode
    ''' <summary>
    ''' Holds the main document between LoadXMLFile and ReadISO11783_TaskData. ReleaseXMLFile sets
    ''' it to Nothing, and the next LoadXMLFile loads into a new document.
    ''' </summary>
    Private xmlDoc As New XmlDocument
    ''' <summary>
    ''' Depth counter shared by all readers. Each Read method adds one on entry and subtracts one
    ''' before it returns, and GetAttributeValue stores the current value with every attribute it
    ''' finds. Starting from 0, root attributes are recorded at 0, CCT attributes at 1 and their CCL
    ''' children at 2. The decrement is not in a Finally block, so an exception inside a reader
    ''' leaves the counter raised for the next read on this instance.
    ''' </summary>
    Public level As Integer = 0
    ''' <summary>
    ''' Placed around every attribute value the writers emit; the value inside has already passed
    ''' through SECS.Escape.
    ''' </summary>
    Public qt As String = ControlChars.Quote 'schreibt einen "-Zeichen

    ''' <summary>
    ''' One record per attribute found: the depth taken from level, the name of the element carrying
    ''' the attribute, the attribute's letter or name, and its text. Because this is a structure,
    ''' items taken out of StructureLevels are copies, and changing them does not change the list.
    ''' </summary>
    Structure StructureLevel
        Dim structLevel As Integer
        Dim structName As String
        Dim attribName As String
        Dim attribValue As String
    End Structure
    ''' <summary>
    ''' Only GetAttributeValue adds to this list, and nothing in this class clears it. Reading a
    ''' second file on the same instance therefore appends to the first file's records. Entries
    ''' follow the order in which attributes are read, which is depth first through the element
    ''' tree.
    ''' </summary>
    Public StructureLevels As New List(Of StructureLevel)
    ''' <summary>
    ''' Returns the text of the named attribute of node, or an empty string when the attribute is
    ''' absent. A present attribute is also added to StructureLevels with level and the node's
    ''' name. After this call an absent attribute and an empty one look the same, and the writers
    ''' treat both as absent through ValueExists. node must be an element, because its Attributes
    ''' collection is used without a check.
    ''' </summary>
    Public Function GetAttributeValue(ByVal level As Integer, ByVal node As XmlNode, ByVal name As String) As String
        ' Starts as String.Empty, so callers always get a string back, even for a missing
        ' attribute.
        Dim value As String = String.Empty
        ' GetNamedItem is looked up once to test and once to read. A missing attribute returns
        ' early with no record, so StructureLevels holds only attributes that were really present
        ' in the file.
        If Not node.Attributes.GetNamedItem(name) Is Nothing Then
            ' InnerText of an attribute node is its value with entity references already resolved,
            ' so &amp; in the file arrives here as a plain &, and SECS.Escape in the writers turns
            ' it back into an entity.
            value = node.Attributes.GetNamedItem(name).InnerText
            ' Records the level passed in by the caller; every caller in this class passes the
            ' shared level field, so the record shows the depth of the reader that asked.
            StructureLevels.Add(New StructureLevel With {.structLevel = level, .structName = node.Name, .attribName = name, .attribValue = value})
        End If

        Return value
    End Function
    ''' <summary>
    ''' Returns the live list itself, not a copy, so a caller that changes it also changes the list
    ''' that later reads append to.
    ''' </summary>
    Public Function GetStructureLevels() As List(Of StructureLevel)
        Return StructureLevels
    End Function
    ''' <summary>
    ''' Must run before ReadISO11783_TaskData. It stores the path parts, because
    ''' ReadExternalFileReferences later resolves XFR files against filepath, and it replaces xmlDoc
    ''' with a newly parsed document. It returns True when parsing succeeds and False on any
    ''' failure.
    ''' </summary>
    Public Function LoadXMLFile(ByVal filepath As String, ByVal filename As String) As Boolean
        Dim result As Boolean = True

        ' Both values are stored before the load is tried, so they hold the new path even when
        ' parsing fails and the method returns False.
        Me.filepath = filepath
        Me.filename = filename
        Try
            ' A new document on every call means no nodes from an earlier file remain, and a call
            ' after ReleaseXMLFile works again. If Load then throws, xmlDoc is left as this new
            ' empty document, and a following ReadISO11783_TaskData finds no root element.
            xmlDoc = New XmlDocument
            ' The path is formed by plain concatenation with no separator added, so "C:\data"
            ' joined with "T.XML" would give "C:\dataT.XML".
            xmlDoc.Load(filepath & filename)
        Catch
            ' Any exception counts as failure here, including a missing file or malformed XML.
            result = False
        End Try
        ' True only when Load returned without throwing; any failure leaves result set to False by
        ' the catch.
        Return result
    End Function
    ''' <summary>
    ''' Reads the ASP children of currentNode into an array, and reads each stamp's PTN children
    ''' through ReadPositions one level deeper. Like every reader in this class, it returns Nothing,
    ''' not an empty array, when currentNode has no matching child. It is called from the comment,
    ''' device, product and worker allocation readers.
    ''' </summary>
    Public Function ReadAllocationStamps(ByVal currentNode As XmlNode) As AllocationStamp()
        ' Raises the shared depth before any attribute is read, so the stamps' attributes are
        ' recorded one level below the allocation element that contains them.
        level = level + 1
        Dim result As AllocationStamp() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        ' "./ASP" selects only direct children with exactly that name, in document order. ASP
        ' elements deeper in the tree are reached only through the reader of their own parent.
        nodeList = currentNode.SelectNodes("./ASP")
        total = nodeList.Count
        If total > 0 Then
            ' result is Nothing at this point, so Preserve has nothing to keep and the statement
            ' simply allocates. For example, total 3 gives indices 0 to 2. The elements are then
            ' filled field by field without New, so these element types must be structures, whose
            ' elements exist as soon as the array does.
            ReDim Preserve result(total - 1)
        End If
        ' With total 0 the loop runs from 0 to -1, which means it does not run at all, and result
        ' stays Nothing.
        For i = 0 To total - 1
            iNode = nodeList(i)
            ' Attribute letters map to fields in a fixed order: A to Started, B to Stopped, C to
            ' Duration and D to Type. A missing letter leaves the field as String.Empty.
            result(i).Started = GetAttributeValue(level, iNode, "A")
            result(i).Stopped = GetAttributeValue(level, iNode, "B")
            result(i).Duration = GetAttributeValue(level, iNode, "C")
            result(i).Type = GetAttributeValue(level, iNode, "D")

            result(i).Started = GetAttributeValue(level, iNode, "A")
            ' ReadPositions raises level again, so for a stamp recorded at depth 3 its PTN
            ' attributes are recorded at depth 4.
            result(i).Positions = ReadPositions(iNode)
        Next
        ' Restores the depth the caller had, so sibling readers called by the same parent record
        ' at the same level.
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads CCG children of currentNode, copying A and B only; there is no nested reader. It is
    ''' called on the root and on the XFC element of an external CCG file.
    ''' </summary>
    Public Function ReadCodedCommentGroups(ByVal currentNode As XmlNode) As CodedCommentGroup()
        level = level + 1
        Dim result As CodedCommentGroup() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./CCG")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).CodedCommentGroupId = GetAttributeValue(level, iNode, "A")
            result(i).CodedCommentGroupDesignator = GetAttributeValue(level, iNode, "B")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads the CCL children of one CCT element, A and B only. Its only caller is
    ''' ReadCodedComments, so these records always sit one level below their CCT.
    ''' </summary>
    Public Function ReadCodedCommentListValues(ByVal currentNode As XmlNode) As CodedCommentListValue()
        level = level + 1
        Dim result As CodedCommentListValue() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./CCL")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).CodedCommentListValueId = GetAttributeValue(level, iNode, "A")
            result(i).CodedCommentListValueDesignator = GetAttributeValue(level, iNode, "B")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads CCT children of currentNode, together with their nested CCL list values.
    ''' </summary>
    Public Function ReadCodedComments(ByVal currentNode As XmlNode) As CodedComment()
        level = level + 1
        Dim result As CodedComment() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./CCT")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).CodedCommentId = GetAttributeValue(level, iNode, "A")
            result(i).CodedCommentDesignator = GetAttributeValue(level, iNode, "B")
            ' Runs between reading B and reading C, so StructureLevels lists a comment's A and B,
            ' then all attributes of its CCL children, then its C and D. The record order follows
            ' the order of these calls, not the alphabetical order of the attribute letters.
            result(i).CodedCommentListValues = ReadCodedCommentListValues(iNode)
            result(i).CodedCommentScope = GetAttributeValue(level, iNode, "C")
            result(i).CodedCommentGroupIdRef = GetAttributeValue(level, iNode, "D")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads CLD children, and each legend's CRG colour ranges through ReadColourRanges.
    ''' </summary>
    Public Function ReadColourLegends(ByVal currentNode As XmlNode) As ColourLegend()
        level = level + 1
        Dim result As ColourLegend() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./CLD")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            ' The field name is used exactly as the structure declares it; the writer reads the
            ' same name back for attribute A.
            result(i).ColourLegengId = GetAttributeValue(level, iNode, "A")
            result(i).DefaultColour = GetAttributeValue(level, iNode, "B")
            result(i).ColourRanges = ReadColourRanges(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads CRG children of one legend: A to MinimumValue, B to MaximumValue, C to Colour. The
    ''' values stay as text, and no range check is made here.
    ''' </summary>
    Public Function ReadColourRanges(ByVal currentNode As XmlNode) As ColourRange()
        level = level + 1
        Dim result As ColourRange() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./CRG")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).MinimumValue = GetAttributeValue(level, iNode, "A")
            result(i).MaximumValue = GetAttributeValue(level, iNode, "B")
            result(i).Colour = GetAttributeValue(level, iNode, "C")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads CAN children of a task. A, B and C hold the coded comment reference, the list value
    ''' reference and the free text, and the ASP stamps are read one level deeper.
    ''' </summary>
    Public Function ReadCommentAllocations(ByVal currentNode As XmlNode) As CommentAllocation()
        level = level + 1
        Dim result As CommentAllocation() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./CAN")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).CodedCommentIdRef = GetAttributeValue(level, iNode, "A")
            result(i).CodedCommentListValueIdRef = GetAttributeValue(level, iNode, "B")
            result(i).FreeCommentText = GetAttributeValue(level, iNode, "C")
            result(i).AllocationStamps = ReadAllocationStamps(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads CNN children of a task. The four attributes form two pairs: A and B fill the _0
    ''' fields, and C and D fill the _1 fields.
    ''' </summary>
    Public Function ReadConnections(ByVal currentNode As XmlNode) As Connection()
        level = level + 1
        Dim result As Connection() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./CNN")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).DeviceIdRef_0 = GetAttributeValue(level, iNode, "A")
            result(i).DeviceElementIdRef_0 = GetAttributeValue(level, iNode, "B")
            result(i).DeviceIdRef_1 = GetAttributeValue(level, iNode, "C")
            result(i).DeviceElementIdRef_1 = GetAttributeValue(level, iNode, "D")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads CTP children, and each crop type's CVT varieties through ReadCropVarieties.
    ''' </summary>
    Public Function ReadCropTypes(ByVal currentNode As XmlNode) As CropType()
        level = level + 1
        Dim result As CropType() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./CTP")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).CropTypeId = GetAttributeValue(level, iNode, "A")
            result(i).CropTypeDesignator = GetAttributeValue(level, iNode, "B")
            result(i).CropVarieties = ReadCropVarieties(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads CVT children of one crop type into the id and designator fields, using the field names
    ''' as declared.
    ''' </summary>
    Public Function ReadCropVarieties(ByVal currentNode As XmlNode) As CropVariety()
        level = level + 1
        Dim result As CropVariety() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./CVT")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).CropVarietId = GetAttributeValue(level, iNode, "A")
            result(i).CropVarietyDesignator = GetAttributeValue(level, iNode, "B")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads CPC children, and each practice's OTR references through
    ''' ReadOperationTechniqueReferences.
    ''' </summary>
    Public Function ReadCulturePractices(ByVal currentNode As XmlNode) As CulturePractice()
        level = level + 1
        Dim result As CulturePractice() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./CPC")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).CulturePracticeId = GetAttributeValue(level, iNode, "A")
            result(i).CulturePracticeDesignator = GetAttributeValue(level, iNode, "B")
            result(i).OperationTechniqueReferences = ReadOperationTechniqueReferences(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads CTR children with thirteen attributes, A to M, and no child elements. Contact fields
    ''' that are absent become String.Empty, and the writer later leaves them out.
    ''' </summary>
    Public Function ReadCustomers(ByVal currentNode As XmlNode) As Customer()
        level = level + 1
        Dim result As Customer() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./CTR")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).CustomerId = GetAttributeValue(level, iNode, "A")
            result(i).CustomerDesignator = GetAttributeValue(level, iNode, "B")
            result(i).CustomerFirstName = GetAttributeValue(level, iNode, "C")
            result(i).CustomerStreet = GetAttributeValue(level, iNode, "D")
            result(i).CustomerPOBox = GetAttributeValue(level, iNode, "E")
            result(i).CustomerPostalCode = GetAttributeValue(level, iNode, "F")
            result(i).CustomerCity = GetAttributeValue(level, iNode, "G")
            result(i).CustomerState = GetAttributeValue(level, iNode, "H")
            result(i).CustomerCountry = GetAttributeValue(level, iNode, "I")
            result(i).CustomerPhone = GetAttributeValue(level, iNode, "J")
            result(i).CustomerMobile = GetAttributeValue(level, iNode, "K")
            result(i).CustomerFax = GetAttributeValue(level, iNode, "L")
            result(i).CustomerEMail = GetAttributeValue(level, iNode, "M")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads DLT children of a task, attributes A to L. All values stay as text, including the
    ''' interval, threshold and bit-position fields.
    ''' </summary>
    Public Function ReadDataLogTriggers(ByVal currentNode As XmlNode) As DataLogTrigger()
        level = level + 1
        Dim result As DataLogTrigger() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./DLT")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).DataLogDDI = GetAttributeValue(level, iNode, "A")
            result(i).DataLogMethod = GetAttributeValue(level, iNode, "B")
            result(i).DataLogDistanceInterval = GetAttributeValue(level, iNode, "C")
            result(i).DataLogTimeInterval = GetAttributeValue(level, iNode, "D")
            result(i).DataLogThresholdMinimum = GetAttributeValue(level, iNode, "E")
            result(i).DataLogThresholdMaximum = GetAttributeValue(level, iNode, "F")
            result(i).DataLogThresholdChange = GetAttributeValue(level, iNode, "G")
            result(i).DeviceElementIdRef = GetAttributeValue(level, iNode, "H")
            result(i).ValuePresentationIdRef = GetAttributeValue(level, iNode, "I")
            result(i).DataLogPGN = GetAttributeValue(level, iNode, "J")
            result(i).DataLogPGNStartBit = GetAttributeValue(level, iNode, "K")
            result(i).DataLogPGNStopBit = GetAttributeValue(level, iNode, "L")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads DLV children of one TIM element, attributes A to F, into the data-log value fields.
    ''' </summary>
    Public Function ReadDataLogValues(ByVal currentNode As XmlNode) As DataLogValue()
        level = level + 1
        Dim result As DataLogValue() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./DLV")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).ProcessDataDdi = GetAttributeValue(level, iNode, "A")
            result(i).ProcessDataValue = GetAttributeValue(level, iNode, "B")
            result(i).DeviceElementIdRef = GetAttributeValue(level, iNode, "C")
            result(i).DataLogPgn = GetAttributeValue(level, iNode, "D")
            result(i).DataLogPgnStartBit = GetAttributeValue(level, iNode, "E")
            result(i).DataLogPgnStopBit = GetAttributeValue(level, iNode, "F")
            result(i).ProcessDataDdi = GetAttributeValue(level, iNode, "A")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads DAN children of a task. A, B and C fill the name value, mask and device reference, and
    ''' the ASP stamps are read below them.
    ''' </summary>
    Public Function ReadDeviceAllocations(ByVal currentNode As XmlNode) As DeviceAllocation()
        level = level + 1
        Dim result As DeviceAllocation() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./DAN")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).WorkingSetMasterNameValue = GetAttributeValue(level, iNode, "A")
            result(i).WorkingSetMasterNameMask = GetAttributeValue(level, iNode, "B")
            result(i).DeviceIdRef = GetAttributeValue(level, iNode, "C")

            result(i).AllocationStamps = ReadAllocationStamps(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads DET children of a device, attributes A to F, and each element's DOR references through
    ''' ReadDeviceObjectReferences.
    ''' </summary>
    Public Function ReadDeviceElements(ByVal currentNode As XmlNode) As DeviceElement()
        level = level + 1
        Dim result As DeviceElement() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./DET")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).DeviceElementId = GetAttributeValue(level, iNode, "A")
            result(i).DeviceElementObjectId = GetAttributeValue(level, iNode, "B")
            result(i).DeviceElementType = GetAttributeValue(level, iNode, "C")
            result(i).DeviceElementDesignator = GetAttributeValue(level, iNode, "D")
            result(i).deviceElementNumber = GetAttributeValue(level, iNode, "E")
            result(i).parentObjectId = GetAttributeValue(level, iNode, "F")
            result(i).DeviceObjectReferences = ReadDeviceObjectReferences(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads DOR children of one device element; only attribute A is used.
    ''' </summary>
    Public Function ReadDeviceObjectReferences(ByVal currentNode As XmlNode) As DeviceObjectReference()
        level = level + 1
        Dim result As DeviceObjectReference() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./DOR")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).DeviceObjectId = GetAttributeValue(level, iNode, "A")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads DPD children of a device, attributes A to F, with no nested elements.
    ''' </summary>
    Public Function ReadDeviceProcessData(ByVal currentNode As XmlNode) As DeviceProcessData()
        level = level + 1
        Dim result As DeviceProcessData() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./DPD")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).DeviceProcessDataObjectId = GetAttributeValue(level, iNode, "A")
            result(i).DeviceProcessDataDDI = GetAttributeValue(level, iNode, "B")
            result(i).DeviceProcessDataProperty = GetAttributeValue(level, iNode, "C")
            result(i).DeviceProcessDataTriggerMethods = GetAttributeValue(level, iNode, "D")
            result(i).DeviceProcessDataDesignator = GetAttributeValue(level, iNode, "E")
            result(i).DeviceValuePresentationObjectId = GetAttributeValue(level, iNode, "F")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads DPT children of a device, attributes A to E, with no nested elements.
    ''' </summary>
    Public Function ReadDeviceProperties(ByVal currentNode As XmlNode) As DeviceProperty()
        level = level + 1
        Dim result As DeviceProperty() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./DPT")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).DevicePropertyObjectId = GetAttributeValue(level, iNode, "A")
            result(i).DevicePropertyDDI = GetAttributeValue(level, iNode, "B")
            result(i).DevicePropertyValue = GetAttributeValue(level, iNode, "C")
            result(i).DevicePropertyDesignator = GetAttributeValue(level, iNode, "D")
            result(i).DeviceValuePresentationObjectId = GetAttributeValue(level, iNode, "E")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads DVC children with attributes A to G. It then calls four nested readers in turn, and
    ''' each raises level by itself, so with devices at the root the DVC attributes are recorded at
    ''' 1, the DET, DPD, DPT and DVP attributes at 2, and the DOR attributes at 3.
    ''' </summary>
    Public Function ReadDevices(ByVal currentNode As XmlNode) As Device()
        level = level + 1
        Dim result As Device() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./DVC")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).DeviceId = GetAttributeValue(level, iNode, "A")
            result(i).DeviceDesignator = GetAttributeValue(level, iNode, "B")
            result(i).DeviceSoftwareVersion = GetAttributeValue(level, iNode, "C")
            result(i).WorkingSetMasterName = GetAttributeValue(level, iNode, "D")
            result(i).DeviceSerialNumber = GetAttributeValue(level, iNode, "E")
            result(i).DeviceStructureLabel = GetAttributeValue(level, iNode, "F")
            result(i).DeviceLocalizationLabel = GetAttributeValue(level, iNode, "G")
            ' The four nested readers run one after another on the same device node; each restores
            ' level before returning, so none of them sees the depth changes made by another.
            result(i).DeviceElements = ReadDeviceElements(iNode)
            result(i).DeviceProcessData = ReadDeviceProcessData(iNode)
            result(i).DeviceProperties = ReadDeviceProperties(iNode)
            result(i).DeviceValuePresentations = ReadDeviceValuePresentations(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads DVP children of a device, attributes A to E, into offset, scale, decimals and unit
    ''' fields, all as text.
    ''' </summary>
    Public Function ReadDeviceValuePresentations(ByVal currentNode As XmlNode) As DeviceValuePresentation()
        level = level + 1
        Dim result As DeviceValuePresentation() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./DVP")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).DeviceValuePresentationObjectId = GetAttributeValue(level, iNode, "A")
            result(i).Offset = GetAttributeValue(level, iNode, "B")
            result(i).Scale = GetAttributeValue(level, iNode, "C")
            result(i).NumberOfDecimals = GetAttributeValue(level, iNode, "D")
            result(i).UnitDesignator = GetAttributeValue(level, iNode, "E")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Handles each XFR child of currentNode. It builds a file name from attribute A, loads that
    ''' file into a separate document and reads the XFC root of that file with the reader chosen by
    ''' the first three letters of A. It then appends the result to the matching top-level array.
    ''' The main document and xmlDoc are left untouched.
    ''' </summary>
    Public Sub ReadExternalFileReferences(ByVal currentNode As XmlNode)
        level = level + 1
        Dim xfrNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./XFR")
        ' Each reference is handled in document order, so entries from an earlier XFR come before
        ' those of a later one in the appended arrays.
        For i = 0 To nodeList.Count - 1
            xfrNode = nodeList(i)
            ' This local document shadows the xmlDoc field, so loading an external file never
            ' replaces the main document held by the class.
            Dim xmlDoc As New XmlDocument()
            ' The name is filepath, then A, then ".xml". For example, filepath "C:\data\" and A
            ' "CTR1" give "C:\data\CTR1.xml". GetAttributeValue runs again for the same attribute
            ' in the Select below, so each XFR adds two identical A records to StructureLevels.
            Dim externalFile As String = filepath & GetAttributeValue(level, xfrNode, "A") & ".xml"
            ' A reference whose full path falls outside the base folder is skipped silently, with
            ' nothing logged or shown, and the loop moves on to the next XFR.
            If Not IsInsideBaseFolder(externalFile) Then
                Continue For
            End If
            ' Load throws on a missing or malformed file, and there is no catch here. The
            ' exception travels to ReadISO11783_TaskData, which shows its message and stops, so
            ' XFR entries after the failing one are not read and level stays raised.
            xmlDoc.Load(externalFile)
            ' "./XFC" is evaluated from the document node, so it finds the root element only when
            ' that root is named XFC. Otherwise the result is Nothing, and the reader called below
            ' raises an exception when it selects children.
            Dim xfcNode As XmlNode = xmlDoc.SelectSingleNode("./XFC")
            ' Upper-casing makes "cct1" choose the CCT branch. An A value shorter than three
            ' characters makes Substring raise ArgumentOutOfRangeException, and a prefix not
            ' listed here matches no Case, so the file is loaded but nothing is kept.
            Select Case GetAttributeValue(level, xfrNode, "A").Substring(0, 3).ToUpper
                Case "CCT"
                    ' Called with level already raised by this method, so CCT attributes from an
                    ' external file are recorded at depth 2. Coded comments read straight from the
                    ' root are recorded at depth 1.
                    Dim cct() As CodedComment = ReadCodedComments(xfcNode)
                    Dim totalcct As Integer = 0
                    ' A top-level array that is still Nothing counts as length 0, so the first
                    ' external file simply becomes the whole array.
                    If ISO11783_TaskData.CodedComments IsNot Nothing Then
                        totalcct = ISO11783_TaskData.CodedComments.Length
                    End If
                    ' Grows the array and keeps its contents. For example, 2 existing comments
                    ' plus 3 from the file give ReDim to index 4, a length of 5. The append reads
                    ' cct.Length, so a referenced file with no CCT child raises
                    ' NullReferenceException here, which ReadISO11783_TaskData's catch then
                    ' reports.
                    ReDim Preserve ISO11783_TaskData.CodedComments(totalcct + cct.Length - 1)
                    ' Copies the new items after the old ones. In the example above, cct(0) to
                    ' cct(2) go to positions 2 to 4, so entries from the main file keep their
                    ' indices.
                    For j = 0 To cct.Length - 1
                        ISO11783_TaskData.CodedComments(totalcct + j) = cct(j)
                    Next
                Case "CCG"
                    ' Same append as the CCT branch, for groups. Entries from the file follow
                    ' those read from the main document, and no check is made for a group id that
                    ' is already present.
                    Dim ccg() As CodedCommentGroup = ReadCodedCommentGroups(xfcNode)
                    Dim totalccg As Integer = 0
                    If ISO11783_TaskData.CodedCommentGroups IsNot Nothing Then
                        totalccg = ISO11783_TaskData.CodedCommentGroups.Length
                    End If
                    ReDim Preserve ISO11783_TaskData.CodedCommentGroups(totalccg + ccg.Length - 1)
                    For j = 0 To ccg.Length - 1
                        ISO11783_TaskData.CodedCommentGroups(totalccg + j) = ccg(j)
                    Next
                Case "CLD"
                    ' Colour legends come in with their nested CRG ranges already filled by
                    ' ReadColourLegends.
                    Dim cld() As ColourLegend = ReadColourLegends(xfcNode)
                    Dim totalcld As Integer = 0
                    If ISO11783_TaskData.ColourLegends IsNot Nothing Then
                        totalcld = ISO11783_TaskData.ColourLegends.Length
                    End If
                    ReDim Preserve ISO11783_TaskData.ColourLegends(totalcld + cld.Length - 1)
                    For j = 0 To cld.Length - 1
                        ISO11783_TaskData.ColourLegends(totalcld + j) = cld(j)
                    Next
                Case "CPC"
                    ' Culture practices come in with their OTR references already read one level
                    ' deeper.
                    Dim cpc() As CulturePractice = ReadCulturePractices(xfcNode)
                    Dim totalcpc As Integer = 0
                    If ISO11783_TaskData.CulturePractices IsNot Nothing Then
                        totalcpc = ISO11783_TaskData.CulturePractices.Length
                    End If
                    ReDim Preserve ISO11783_TaskData.CulturePractices(totalcpc + cpc.Length - 1)
                    For j = 0 To cpc.Length - 1
                        ISO11783_TaskData.CulturePractices(totalcpc + j) = cpc(j)
                    Next
                Case "CTP"
                    ' Crop types come in with their CVT varieties; the varieties are not merged
                    ' with those of a crop type of the same id.
                    Dim ctp() As CropType = ReadCropTypes(xfcNode)
                    Dim totalctp As Integer = 0
                    If ISO11783_TaskData.CropTypes IsNot Nothing Then
                        totalctp = ISO11783_TaskData.CropTypes.Length
                    End If
                    ReDim Preserve ISO11783_TaskData.CropTypes(totalctp + ctp.Length - 1)
                    For j = 0 To ctp.Length - 1
                        ISO11783_TaskData.CropTypes(totalctp + j) = ctp(j)
                    Next
                Case "CTR"
                    ' From here on each Case declares its own total. Each Case block is a separate
                    ' scope in Visual Basic, so these declarations do not clash with one another
                    ' or with the loop variables.
                    Dim ct() As Customer = ReadCustomers(xfcNode)
                    Dim total As Integer = 0
                    If ISO11783_TaskData.Customers IsNot Nothing Then
                        total = ISO11783_TaskData.Customers.Length
                    End If
                    ReDim Preserve ISO11783_TaskData.Customers(total + ct.Length - 1)
                    For j = 0 To ct.Length - 1
                        ISO11783_TaskData.Customers(total + j) = ct(j)
                    Next
                Case "DVC"
                    ' Devices are read with all four nested groups, so a device from an external
                    ' file is complete before it is appended.
                    Dim dev() As Device = ReadDevices(xfcNode)
                    Dim total As Integer = 0
                    If ISO11783_TaskData.Devices IsNot Nothing Then
                        total = ISO11783_TaskData.Devices.Length
                    End If
                    ReDim Preserve ISO11783_TaskData.Devices(total + dev.Length - 1)
                    For j = 0 To dev.Length - 1
                        ISO11783_TaskData.Devices(total + j) = dev(j)
                    Next
                Case "FRM"
                    Dim frm() As Farm = ReadFarms(xfcNode)
                    Dim total As Integer = 0
                    If ISO11783_TaskData.Farms IsNot Nothing Then
                        total = ISO11783_TaskData.Farms.Length
                    End If
                    ReDim Preserve ISO11783_TaskData.Farms(total + frm.Length - 1)
                    For j = 0 To frm.Length - 1
                        ISO11783_TaskData.Farms(total + j) = frm(j)
                    Next
                Case "OTQ"
                    ' Operation techniques are appended with their A and B attributes only.
                    Dim otq() As OperationTechnique = ReadOperationTechniques(xfcNode)
                    Dim total As Integer = 0
                    If ISO11783_TaskData.OperationTechniques IsNot Nothing Then
                        total = ISO11783_TaskData.OperationTechniques.Length
                    End If
                    ReDim Preserve ISO11783_TaskData.OperationTechniques(total + otq.Length - 1)
                    For j = 0 To otq.Length - 1
                        ISO11783_TaskData.OperationTechniques(total + j) = otq(j)
                    Next
                Case "PDT"
                    ' Products are appended with attributes A to E; the group and
                    ' value-presentation references stay as text.
                    Dim pdt() As Product = ReadProducts(xfcNode)
                    Dim total As Integer = 0
                    If ISO11783_TaskData.Products IsNot Nothing Then
                        total = ISO11783_TaskData.Products.Length
                    End If
                    ReDim Preserve ISO11783_TaskData.Products(total + pdt.Length - 1)
                    For j = 0 To pdt.Length - 1
                        ISO11783_TaskData.Products(total + j) = pdt(j)
                    Next
                Case "PFD"
                    ' Partfields come in with their polygons, linestrings and points, read to the
                    ' same depth as those in the main file.
                    Dim pfd() As Partfield = ReadPartfields(xfcNode)
                    Dim total As Integer = 0
                    If ISO11783_TaskData.Partfields IsNot Nothing Then
                        total = ISO11783_TaskData.Partfields.Length
                    End If
                    ReDim Preserve ISO11783_TaskData.Partfields(total + pfd.Length - 1)
                    For j = 0 To pfd.Length - 1
                        ISO11783_TaskData.Partfields(total + j) = pfd(j)
                    Next
                Case "PGP"
                    ' Product groups are appended with their id and designator.
                    Dim pgp() As ProductGroup = ReadProductGroups(xfcNode)
                    Dim total As Integer = 0
                    If ISO11783_TaskData.ProductGroups IsNot Nothing Then
                        total = ISO11783_TaskData.ProductGroups.Length
                    End If
                    ReDim Preserve ISO11783_TaskData.ProductGroups(total + pgp.Length - 1)
                    For j = 0 To pgp.Length - 1
                        ISO11783_TaskData.ProductGroups(total + j) = pgp(j)
                    Next
                Case "TSK"
                    ' Tasks come in with all eleven nested collections filled by ReadTasks,
                    ' including time logs and grids.
                    Dim tsk() As Task = ReadTasks(xfcNode)
                    Dim total As Integer = 0
                    If ISO11783_TaskData.Tasks IsNot Nothing Then
                        total = ISO11783_TaskData.Tasks.Length
                    End If
                    ReDim Preserve ISO11783_TaskData.Tasks(total + tsk.Length - 1)
                    For j = 0 To tsk.Length - 1
                        ISO11783_TaskData.Tasks(total + j) = tsk(j)
                    Next
                Case "VPN"
                    ' Value presentations are appended with attributes A to F.
                    Dim vpn() As ValuePresentation = ReadValuePresentations(xfcNode)
                    Dim total As Integer = 0
                    If ISO11783_TaskData.ValuePresentations IsNot Nothing Then
                        total = ISO11783_TaskData.ValuePresentations.Length
                    End If
                    ReDim Preserve ISO11783_TaskData.ValuePresentations(total + vpn.Length - 1)
                    For j = 0 To vpn.Length - 1
                        ISO11783_TaskData.ValuePresentations(total + j) = vpn(j)
                    Next
                Case "WKR"
                    ' Workers are appended with attributes A to M, like customers.
                    Dim wkr() As Worker = ReadWorkers(xfcNode)
                    Dim total As Integer = 0
                    If ISO11783_TaskData.Workers IsNot Nothing Then
                        total = ISO11783_TaskData.Workers.Length
                    End If
                    ReDim Preserve ISO11783_TaskData.Workers(total + wkr.Length - 1)
                    For j = 0 To wkr.Length - 1
                        ISO11783_TaskData.Workers(total + j) = wkr(j)
                    Next
            End Select
        Next
        ' Runs only after every XFR was handled; an exception from Load or from a reader skips
        ' this line.
        level = level - 1
    End Sub
    ''' <summary>
    ''' Decides whether candidate, once turned into a full path, lies inside the folder given by
    ''' filepath. It compares path prefixes, ignoring case.
    ''' </summary>
    Private Function IsInsideBaseFolder(ByVal candidate As String) As Boolean
        ' Appending "x" makes GetDirectoryName return the folder itself whether or not filepath is
        ' absolute. For example, "C:\data\" becomes "C:\data\x", then "C:\data". If filepath lacks
        ' the trailing separator, "C:\data" becomes "C:\datax", whose folder is "C:\". A relative
        ' or empty filepath is resolved against the current working directory.
        Dim baseDir As String = Path.GetDirectoryName(Path.GetFullPath(filepath & "x"))
        ' The trailing separator is added so that a prefix test for "C:\data\" does not also
        ' accept a sibling folder such as "C:\data2\".
        baseDir = baseDir.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        ' GetFullPath resolves ".." segments. For example, "C:\data\..\other\CTR2.xml" becomes
        ' "C:\other\CTR2.xml", which fails the test below, while "C:\data\CTR1.xml" passes it.
        Dim fullPath As String = Path.GetFullPath(candidate)
        ' OrdinalIgnoreCase compares characters by code, ignoring letter case, so "c:\DATA\x.xml"
        ' still counts as inside "C:\data\".
        Return fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase)
    End Function
    Public Function ReadFarms(ByVal currentNode As XmlNode) As Farm()
        level = level + 1
        Dim result As Farm() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./FRM")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).FarmId = GetAttributeValue(level, iNode, "A")
            result(i).FarmDesignator = GetAttributeValue(level, iNode, "B")
            result(i).FarmStreet = GetAttributeValue(level, iNode, "C")
            result(i).FarmPOBox = GetAttributeValue(level, iNode, "D")
            result(i).FarmPostalCode = GetAttributeValue(level, iNode, "E")
            result(i).FarmCity = GetAttributeValue(level, iNode, "F")
            result(i).FarmState = GetAttributeValue(level, iNode, "G")
            result(i).FarmCountry = GetAttributeValue(level, iNode, "H")
            result(i).CustomeridRef = GetAttributeValue(level, iNode, "I")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads GRD children, attributes A to J, all kept as text. The grid file named in G is not
    ''' opened here, only its name and length are stored.
    ''' </summary>
    Public Function ReadGrids(ByVal currentNode As XmlNode) As Grid()
        level = level + 1
        Dim result As Grid() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./GRD")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).GridMinimumNorthPosition = GetAttributeValue(level, iNode, "A")
            result(i).GridMinimumEastPosition = GetAttributeValue(level, iNode, "B")
            result(i).GridCellNorthSize = GetAttributeValue(level, iNode, "C")
            result(i).GridCellEastSize = GetAttributeValue(level, iNode, "D")
            result(i).GridMaximumColumn = GetAttributeValue(level, iNode, "E")
            result(i).GridMaximumRow = GetAttributeValue(level, iNode, "F")
            result(i).Filename = GetAttributeValue(level, iNode, "G")
            result(i).Filelength = GetAttributeValue(level, iNode, "H")
            result(i).GridType = GetAttributeValue(level, iNode, "I")
            result(i).TreatmentCodeZone = GetAttributeValue(level, iNode, "J")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Entry point for reading after LoadXMLFile. It copies the root attributes, fills each
    ''' top-level array from the root's direct children, then merges external files. Any exception
    ''' is caught and shown in a message box, so the method always returns normally and the caller
    ''' cannot tell from the return whether the read succeeded.
    ''' </summary>
    Public Sub ReadISO11783_TaskData()
        Try
            ' An absolute path from the document node, so it finds the root only when the document
            ' element is named exactly ISO11783_TaskData. After ReleaseXMLFile, xmlDoc is Nothing,
            ' and this call raises an exception that the catch below reports.
            rootNode = xmlDoc.SelectSingleNode("/ISO11783_TaskData")
            ' Root attributes are looked up by their full names rather than by letters, and are
            ' recorded at the current level, which is 0 on a new instance.
            ISO11783_TaskData.VersionMajor = GetAttributeValue(level, rootNode, "VersionMajor")
            ISO11783_TaskData.VersionMinor = GetAttributeValue(level, rootNode, "VersionMinor")
            ISO11783_TaskData.ManagementSoftwareVersion = GetAttributeValue(level, rootNode, "ManagementSoftwareVersion")
            ISO11783_TaskData.ManagementSoftwareManufacturer = GetAttributeValue(level, rootNode, "ManagementSoftwareManufacturer")
            ISO11783_TaskData.ManagementSoftwareVersion = GetAttributeValue(level, rootNode, "ManagementSoftwareVersion")
            ISO11783_TaskData.TaskControllerManufacturer = GetAttributeValue(level, rootNode, "TaskControllerManufacturer")
            ISO11783_TaskData.TaskControllerVersion = GetAttributeValue(level, rootNode, "TaskControllerVersion")
            ISO11783_TaskData.DataTransferOrigin = GetAttributeValue(level, rootNode, "DataTransferOrigin")

            ' Each top-level array is replaced, not appended to, so calling this method twice
            ' reads the main file afresh. Arrays enlarged by an earlier external merge are also
            ' overwritten.
            ISO11783_TaskData.CodedComments = ReadCodedComments(rootNode)
            ISO11783_TaskData.CodedCommentGroups = ReadCodedCommentGroups(rootNode)
            ISO11783_TaskData.ColourLegends = ReadColourLegends(rootNode)
            ISO11783_TaskData.CropTypes = ReadCropTypes(rootNode)
            ISO11783_TaskData.CulturePractices = ReadCulturePractices(rootNode)
            ISO11783_TaskData.Customers = ReadCustomers(rootNode)
            ISO11783_TaskData.Farms = ReadFarms(rootNode)
            ISO11783_TaskData.Devices = ReadDevices(rootNode)
            ISO11783_TaskData.OperationTechniques = ReadOperationTechniques(rootNode)
            ISO11783_TaskData.Partfields = ReadPartfields(rootNode)
            ISO11783_TaskData.Products = ReadProducts(rootNode)
            ISO11783_TaskData.ProductGroups = ReadProductGroups(rootNode)
            ISO11783_TaskData.Tasks = ReadTasks(rootNode)
            ISO11783_TaskData.ValuePresentations = ReadValuePresentations(rootNode)
            ISO11783_TaskData.Workers = ReadWorkers(rootNode)

            ' Must come after the assignments above, because it appends to those arrays. If it ran
            ' first, the assignments would throw the externally read entries away.
            ReadExternalFileReferences(rootNode)
        Catch ex As Exception
            ' Shows only the exception text. Arrays assigned before the failure keep their new
            ' data, and those after it are left as they were, so a partial read looks like a full
            ' one to later code.
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reads LSG children, attributes A to E, and each linestring's PNT points one level deeper. It
    ''' is called from ReadPartfields and ReadPolygons.
    ''' </summary>
    Public Function ReadLinestrings(ByVal currentNode As XmlNode) As Linestring()
        level = level + 1
        Dim result As Linestring() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./LSG")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).LinestringType = GetAttributeValue(level, iNode, "A")
            result(i).LinestringDesignator = GetAttributeValue(level, iNode, "B")
            result(i).LinestringWidth = GetAttributeValue(level, iNode, "C")
            result(i).LinestringLength = GetAttributeValue(level, iNode, "D")
            result(i).LinestringColour = GetAttributeValue(level, iNode, "E")
            result(i).Points = ReadPoints(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads OTR children of one culture practice; only attribute A is used.
    ''' </summary>
    Public Function ReadOperationTechniqueReferences(ByVal currentNode As XmlNode) As OperationTechniqueReference()
        level = level + 1
        Dim result As OperationTechniqueReference() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./OTR")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).OperationTechniqueIdRef = GetAttributeValue(level, iNode, "A")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads OTQ children, A and B only, with no nested elements.
    ''' </summary>
    Public Function ReadOperationTechniques(ByVal currentNode As XmlNode) As OperationTechnique()
        level = level + 1
        Dim result As OperationTechnique() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./OTQ")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).OperationTechniqueId = GetAttributeValue(level, iNode, "A")
            result(i).OperationTechniqueDesignator = GetAttributeValue(level, iNode, "B")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads OTP children of a task into the two reference fields, A and B.
    ''' </summary>
    Public Function ReadOperTechPractices(ByVal currentNode As XmlNode) As OperTechPractice()
        level = level + 1
        Dim result As OperTechPractice() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./OTP")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).CulturalPracticeIdRef = GetAttributeValue(level, iNode, "A")
            result(i).OperationTechniqueIdRef = GetAttributeValue(level, iNode, "B")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads PFD children, attributes A to I, then three nested groups in turn: PLN, LSG and PNT.
    ''' With partfields at the root, the PLN attributes are recorded at 2, a polygon's LSG at 3, and
    ''' their PNT at 4.
    ''' </summary>
    Public Function ReadPartfields(ByVal currentNode As XmlNode) As Partfield()
        level = level + 1
        Dim result As Partfield() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./PFD")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).PartfieldId = GetAttributeValue(level, iNode, "A")
            result(i).PartfieldCode = GetAttributeValue(level, iNode, "B")
            result(i).PartfieldDesignator = GetAttributeValue(level, iNode, "C")
            result(i).PartfieldArea = GetAttributeValue(level, iNode, "D")
            result(i).CustomerIdRef = GetAttributeValue(level, iNode, "E")
            result(i).FarmIdRef = GetAttributeValue(level, iNode, "F")
            result(i).CropTypeIdRef = GetAttributeValue(level, iNode, "G")
            result(i).CropVarietyIdRef = GetAttributeValue(level, iNode, "H")
            result(i).FieldIdRef = GetAttributeValue(level, iNode, "I")
            ' Polygons are read first, then the partfield's own linestrings and points.
            ' Linestrings inside a polygon are held only under that polygon, not in the
            ' partfield's Linestrings array.
            result(i).Polygons = ReadPolygons(iNode)
            result(i).Linestrings = ReadLinestrings(iNode)
            result(i).Points = ReadPoints(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads PNT children, attributes A to F, into type, designator, north, east, up and colour
    ''' fields, all as text.
    ''' </summary>
    Public Function ReadPoints(ByVal currentNode As XmlNode) As Point()
        level = level + 1
        Dim result As Point() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./PNT")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).PointType = GetAttributeValue(level, iNode, "A")
            result(i).PointDesignator = GetAttributeValue(level, iNode, "B")
            result(i).PositionNorth = GetAttributeValue(level, iNode, "C")
            result(i).PositionEast = GetAttributeValue(level, iNode, "D")
            result(i).PositionUp = GetAttributeValue(level, iNode, "E")
            result(i).PointColour = GetAttributeValue(level, iNode, "F")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads PLN children, attributes A to D, and each polygon's LSG linestrings through
    ''' ReadLinestrings.
    ''' </summary>
    Public Function ReadPolygons(ByVal currentNode As XmlNode) As Polygon()
        level = level + 1
        Dim result As Polygon() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./PLN")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).PolygonType = GetAttributeValue(level, iNode, "A")
            result(i).PolygonDesignator = GetAttributeValue(level, iNode, "B")
            result(i).PolygonArea = GetAttributeValue(level, iNode, "C")
            result(i).PolygonColour = GetAttributeValue(level, iNode, "D")
            result(i).Linestrings = ReadLinestrings(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads PTN children, attributes A to I, with no nested elements. It is called from
    ''' ReadAllocationStamps and ReadTimes.
    ''' </summary>
    Public Function ReadPositions(ByVal currentNode As XmlNode) As Position()
        level = level + 1
        Dim result As Position() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./PTN")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).PositionNorth = GetAttributeValue(level, iNode, "A")
            result(i).PositionEast = GetAttributeValue(level, iNode, "B")
            result(i).PositionUp = GetAttributeValue(level, iNode, "C")
            result(i).PositionStatus = GetAttributeValue(level, iNode, "D")
            result(i).PDOP = GetAttributeValue(level, iNode, "E")
            result(i).HDOP = GetAttributeValue(level, iNode, "F")
            result(i).NumberOfSatellites = GetAttributeValue(level, iNode, "G")
            result(i).GpsUtcTime = GetAttributeValue(level, iNode, "H")
            result(i).GpsUtcDate = GetAttributeValue(level, iNode, "I")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads the PDV children found directly under one PDV element, attributes A to E. It does not
    ''' call itself, so a PDV nested under a child PDV is not read.
    ''' </summary>
    Public Function ReadProcessDataVariableChildren(ByVal currentNode As XmlNode) As ProcessDataVariableChild()
        level = level + 1
        Dim result As ProcessDataVariableChild() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./PDV")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).ProcessDataDDI = GetAttributeValue(level, iNode, "A")
            result(i).ProcessDataValue = GetAttributeValue(level, iNode, "B")
            result(i).ProductIdRef = GetAttributeValue(level, iNode, "C")
            result(i).DeviceElementIdRef = GetAttributeValue(level, iNode, "D")
            result(i).ValuePresentationIdRef = GetAttributeValue(level, iNode, "E")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads the PDV children of a treatment zone. Each PDV's own PDV children are read one level
    ''' deeper into ProcessDataVariableChildren.
    ''' </summary>
    Public Function ReadProcessDataVariables(ByVal currentNode As XmlNode) As ProcessDataVariable()
        level = level + 1
        Dim result As ProcessDataVariable() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./PDV")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).ProcessDataDDI = GetAttributeValue(level, iNode, "A")
            result(i).ProcessDataValue = GetAttributeValue(level, iNode, "B")
            result(i).ProductIdRef = GetAttributeValue(level, iNode, "C")
            result(i).DeviceElementIdRef = GetAttributeValue(level, iNode, "D")
            result(i).ValuePresentationIdRef = GetAttributeValue(level, iNode, "E")
            result(i).ProcessDataVariableChildren = ReadProcessDataVariableChildren(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads PAN children of a task, attributes A to F, and their ASP stamps one level deeper.
    ''' </summary>
    Public Function ReadProductAllocations(ByVal currentNode As XmlNode) As ProductAllocation()
        level = level + 1
        Dim result As ProductAllocation() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./PAN")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).ProductIdRef = GetAttributeValue(level, iNode, "A")
            result(i).AmountDDI = GetAttributeValue(level, iNode, "B")
            result(i).AmountValue = GetAttributeValue(level, iNode, "C")
            result(i).TransferMode = GetAttributeValue(level, iNode, "D")
            result(i).DeviceElementIdRef = GetAttributeValue(level, iNode, "E")
            result(i).ValuePresentationIdRef = GetAttributeValue(level, iNode, "F")
            result(i).AllocationStamps = ReadAllocationStamps(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads PGP children, A and B only, with no nested elements.
    ''' </summary>
    Public Function ReadProductGroups(ByVal currentNode As XmlNode) As ProductGroup()
        level = level + 1
        Dim result As ProductGroup() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./PGP")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).ProductGroupId = GetAttributeValue(level, iNode, "A")
            result(i).ProductGroupDesignator = GetAttributeValue(level, iNode, "B")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads PDT children, attributes A to E, with no nested elements.
    ''' </summary>
    Public Function ReadProducts(ByVal currentNode As XmlNode) As Product()
        level = level + 1
        Dim result As Product() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./PDT")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).ProductId = GetAttributeValue(level, iNode, "A")
            result(i).ProductDesignator = GetAttributeValue(level, iNode, "B")
            result(i).ProductGroupIdRef = GetAttributeValue(level, iNode, "C")
            result(i).ValuePresentationIdRef = GetAttributeValue(level, iNode, "D")
            result(i).AmountDDI = GetAttributeValue(level, iNode, "E")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads TSK children, attributes A to J, then eleven nested groups in a fixed order. Each
    ''' nested reader restores level, so all eleven record their attributes at the task's depth plus
    ''' one.
    ''' </summary>
    Public Function ReadTasks(ByVal currentNode As XmlNode) As Task()
        level = level + 1
        Dim result As Task() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./TSK")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).TaskId = GetAttributeValue(level, iNode, "A")
            result(i).TaskDesignator = GetAttributeValue(level, iNode, "B")
            result(i).CustomerIdRef = GetAttributeValue(level, iNode, "C")
            result(i).FarmIdRef = GetAttributeValue(level, iNode, "D")
            result(i).PartfieldIdRef = GetAttributeValue(level, iNode, "E")
            result(i).ResponsibleWorkerIdRef = GetAttributeValue(level, iNode, "F")
            result(i).TaskStatus = GetAttributeValue(level, iNode, "G")
            result(i).DefaultTreatmentZoneCode = GetAttributeValue(level, iNode, "H")
            result(i).PositionLostTreatmentZoneCode = GetAttributeValue(level, iNode, "I")
            result(i).OutOfFieldTreatmentZoneCode = GetAttributeValue(level, iNode, "J")
            result(i).TreatmentZones = ReadTreatmentZones(iNode)
            ' TIM elements directly under the task are read here, while TIM elements inside a TLG
            ' are read again later through ReadTimeLogs into that time log.
            result(i).Times = ReadTimes(iNode)
            result(i).OperTechPractices = ReadOperTechPractices(iNode)
            result(i).WorkerAllocations = ReadWorkerAllocations(iNode)
            result(i).DeviceAllocations = ReadDeviceAllocations(iNode)
            result(i).Connections = ReadConnections(iNode)
            result(i).ProductAllocations = ReadProductAllocations(iNode)
            result(i).DataLogTriggers = ReadDataLogTriggers(iNode)
            result(i).CommentAllocations = ReadCommentAllocations(iNode)
            result(i).TimeLogs = ReadTimeLogs(iNode)
            result(i).Grids = ReadGrids(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads TLG children of a task, attributes A to C, and each log's TIM children one level
    ''' deeper.
    ''' </summary>
    Public Function ReadTimeLogs(ByVal currentNode As XmlNode) As TimeLog()
        level = level + 1
        Dim result As TimeLog() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./TLG")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).FileName = GetAttributeValue(level, iNode, "A")
            result(i).FileLength = GetAttributeValue(level, iNode, "B")
            result(i).TimeLogType = GetAttributeValue(level, iNode, "C")
            result(i).Times = ReadTimes(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads TIM children, attributes A to D, then PTN positions and DLV values one level deeper.
    ''' The positions go into the field named Postions, as declared.
    ''' </summary>
    Public Function ReadTimes(ByVal currentNode As XmlNode) As Time()
        level = level + 1
        Dim result As Time() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./TIM")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).Start = GetAttributeValue(level, iNode, "A")
            result(i).DoStop = GetAttributeValue(level, iNode, "B")
            result(i).Duration = GetAttributeValue(level, iNode, "C")
            result(i).Type = GetAttributeValue(level, iNode, "D")
            result(i).Postions = ReadPositions(iNode)
            result(i).DataLogValues = ReadDataLogValues(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads TZN children of a task, attributes A to C, then polygons and process data variables
    ''' one level deeper.
    ''' </summary>
    Public Function ReadTreatmentZones(ByVal currentNode As XmlNode) As TreatmentZone()
        level = level + 1
        Dim result As TreatmentZone() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./TZN")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).TreatmentZoneCode = GetAttributeValue(level, iNode, "A")
            result(i).TreatmentZoneDesignator = GetAttributeValue(level, iNode, "B")
            result(i).TreatmentZoneColour = GetAttributeValue(level, iNode, "C")
            result(i).Polygons = ReadPolygons(iNode)
            result(i).ProcessDataVariables = ReadProcessDataVariables(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads VPN children, attributes A to F, with no nested elements.
    ''' </summary>
    Public Function ReadValuePresentations(ByVal currentNode As XmlNode) As ValuePresentation()
        level = level + 1
        Dim result As ValuePresentation() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./VPN")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).ValuePresentationId = GetAttributeValue(level, iNode, "A")
            result(i).Offset = GetAttributeValue(level, iNode, "B")
            result(i).Scale = GetAttributeValue(level, iNode, "C")
            result(i).NumberOfDecimals = GetAttributeValue(level, iNode, "D")
            result(i).UnitDesignator = GetAttributeValue(level, iNode, "E")
            result(i).ColourLegendIdRef = GetAttributeValue(level, iNode, "F")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads WAN children of a task: A is the worker reference, and the ASP stamps are read below
    ''' it.
    ''' </summary>
    Public Function ReadWorkerAllocations(ByVal currentNode As XmlNode) As WorkerAllocation()
        level = level + 1
        Dim result As WorkerAllocation() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./WAN")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).WorkerIdRef = GetAttributeValue(level, iNode, "A")
            result(i).AllocationStamps = ReadAllocationStamps(iNode)
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Reads WKR children with thirteen attributes, A to M, and no child elements.
    ''' </summary>
    Public Function ReadWorkers(ByVal currentNode As XmlNode) As Worker()
        level = level + 1
        Dim result As Worker() = Nothing
        Dim total As Integer
        Dim iNode As XmlNode
        Dim nodeList As XmlNodeList
        nodeList = currentNode.SelectNodes("./WKR")
        total = nodeList.Count
        If total > 0 Then
            ReDim Preserve result(total - 1)
        End If
        For i = 0 To total - 1
            iNode = nodeList(i)
            result(i).WorkerId = GetAttributeValue(level, iNode, "A")
            result(i).WorkerDesignator = GetAttributeValue(level, iNode, "B")
            result(i).WorkerFirstName = GetAttributeValue(level, iNode, "C")
            result(i).WorkerStreet = GetAttributeValue(level, iNode, "D")
            result(i).WorkerPOBox = GetAttributeValue(level, iNode, "E")
            result(i).WorkerPostalCode = GetAttributeValue(level, iNode, "F")
            result(i).WorkerCity = GetAttributeValue(level, iNode, "G")
            result(i).WorkerState = GetAttributeValue(level, iNode, "H")
            result(i).WorkerCountry = GetAttributeValue(level, iNode, "I")
            result(i).WorkerPhone = GetAttributeValue(level, iNode, "J")
            result(i).WorkerMobile = GetAttributeValue(level, iNode, "K")
            result(i).WorkerLicenseNumber = GetAttributeValue(level, iNode, "L")
            result(i).WorkerEmail = GetAttributeValue(level, iNode, "M")
        Next
        level = level - 1
        Return result
    End Function
    ''' <summary>
    ''' Drops the main document so it can be collected, while ISO11783_TaskData keeps its data.
    ''' LoadXMLFile on the same instance afterwards loads into a new document.
    ''' </summary>
    Public Sub ReleaseXMLFile()
        ' Until LoadXMLFile runs again, ReadISO11783_TaskData finds no document and reports an
        ' exception through its catch, while the writers keep working from the stored arrays.
        xmlDoc = Nothing
    End Sub
    ''' <summary>
    ''' In Visual Basic, = on strings treats Nothing as equal to String.Empty, so both Nothing and
    ''' "" give False. The writers call this only for optional attributes. For example, a
    ''' CustomerFirstName of "" leaves attribute C out of the output entirely.
    ''' </summary>
    Public Function ValueExists(ByVal attributeValue As String) As Boolean
        If Not attributeValue = String.Empty Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Writes one self-closing CCG element per group. Both attributes are always written, so an
    ''' empty designator comes out as B="".
    ''' </summary>
    Public Sub WriteCodedCommentGroups(ByVal sw As StreamWriter)
        If ISO11783_TaskData.CodedCommentGroups IsNot Nothing Then
            For i As Integer = 0 To ISO11783_TaskData.CodedCommentGroups.Length - 1
                sw.Write("<CCG A=" & qt & SECS.Escape(ISO11783_TaskData.CodedCommentGroups(i).CodedCommentGroupId) & qt _
                          & " B=" & qt & SECS.Escape(ISO11783_TaskData.CodedCommentGroups(i).CodedCommentGroupDesignator) & qt & " />" & e)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes each CCT with A, B and C always present and D only when it has a value. The element
    ''' is always written with an opening and a closing tag, even when it has no CCL children.
    ''' </summary>
    Public Sub WriteCodedComments(ByVal sw As StreamWriter)
        If ISO11783_TaskData.CodedComments IsNot Nothing Then
            For i As Integer = 0 To ISO11783_TaskData.CodedComments.Length - 1
                sw.Write("<CCT  A=" & qt & SECS.Escape(ISO11783_TaskData.CodedComments(i).CodedCommentId) & qt _
                        & " B=" & qt & SECS.Escape(ISO11783_TaskData.CodedComments(i).CodedCommentDesignator) & qt _
                        & " C=" & qt & SECS.Escape(ISO11783_TaskData.CodedComments(i).CodedCommentScope) & qt)
                If ValueExists(ISO11783_TaskData.CodedComments(i).CodedCommentGroupIdRef) Then
                    sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.CodedComments(i).CodedCommentGroupIdRef) & qt)
                End If
                sw.Write(">" & e)

                ' A comment with no list values produces just the opening tag followed by </CCT>,
                ' with nothing between them.
                If ISO11783_TaskData.CodedComments(i).CodedCommentListValues IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.CodedComments(i).CodedCommentListValues.Length - 1
                        sw.Write("<CCL A=" & qt & SECS.Escape(ISO11783_TaskData.CodedComments(i).CodedCommentListValues(j).CodedCommentListValueId) & qt _
                                    & " B=" & qt & SECS.Escape(ISO11783_TaskData.CodedComments(i).CodedCommentListValues(j).CodedCommentListValueDesignator) & qt & " />" & e)
                    Next
                End If
                sw.Write("</CCT>" & e)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes each CLD with its CRG ranges nested inside. B is optional, and the three CRG
    ''' attributes are always written.
    ''' </summary>
    Public Sub WriteColourLegends(ByVal sw As StreamWriter)
        If ISO11783_TaskData.ColourLegends IsNot Nothing Then
            For i As Integer = 0 To ISO11783_TaskData.ColourLegends.Length - 1
                sw.Write("<CLD A=" & qt & SECS.Escape(ISO11783_TaskData.ColourLegends(i).ColourLegengId) & qt)
                If ValueExists(ISO11783_TaskData.ColourLegends(i).DefaultColour) Then
                    sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.ColourLegends(i).DefaultColour) & qt)
                End If
                sw.Write(" >" & e)

                If ISO11783_TaskData.ColourLegends(i).ColourRanges IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.ColourLegends(i).ColourRanges.Length - 1
                        sw.Write("<CRG A=" & qt & SECS.Escape(ISO11783_TaskData.ColourLegends(i).ColourRanges(j).MinimumValue) & qt _
                                 & " B=" & qt & SECS.Escape(ISO11783_TaskData.ColourLegends(i).ColourRanges(j).MaximumValue) & qt _
                                 & " C=" & qt & SECS.Escape(ISO11783_TaskData.ColourLegends(i).ColourRanges(j).Colour) & qt & " />" & e)
                    Next
                End If

                sw.Write("</CLD>" & e)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes each CTP with both attributes, and its CVT varieties as self-closing elements inside
    ''' it.
    ''' </summary>
    Public Sub WriteCropTypes(ByVal sw As StreamWriter)
        If ISO11783_TaskData.CropTypes IsNot Nothing Then
            For i As Integer = 0 To ISO11783_TaskData.CropTypes.Length - 1
                sw.Write("<CTP A=" & qt & SECS.Escape(ISO11783_TaskData.CropTypes(i).CropTypeId) & qt _
                         & " B=" & qt & SECS.Escape(ISO11783_TaskData.CropTypes(i).CropTypeDesignator) & qt & " >" & e)

                If ISO11783_TaskData.CropTypes(i).CropVarieties IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.CropTypes(i).CropVarieties.Length - 1
                        sw.Write("<CVT A=" & qt & SECS.Escape(ISO11783_TaskData.CropTypes(i).CropVarieties(j).CropVarietId) & qt _
                                 & " B=" & qt & SECS.Escape(ISO11783_TaskData.CropTypes(i).CropVarieties(j).CropVarietyDesignator) & qt & " />" & e)
                    Next
                End If

                sw.Write("</CTP>" & e)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes each CPC with both attributes, and its OTR references nested inside as self-closing
    ''' elements.
    ''' </summary>
    Public Sub WriteCulturalPractices(ByVal sw As StreamWriter)
        If ISO11783_TaskData.CulturePractices IsNot Nothing Then
            For i As Integer = 0 To ISO11783_TaskData.CulturePractices.Length - 1
                sw.Write("<CPC A=" & qt & SECS.Escape(ISO11783_TaskData.CulturePractices(i).CulturePracticeId) & qt _
                        & " B=" & qt & SECS.Escape(ISO11783_TaskData.CulturePractices(i).CulturePracticeDesignator) & qt & " >" & e)

                If ISO11783_TaskData.CulturePractices(i).OperationTechniqueReferences IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.CulturePractices(i).OperationTechniqueReferences.Length - 1
                        sw.Write("<OTR A=" & qt & SECS.Escape(ISO11783_TaskData.CulturePractices(i).OperationTechniqueReferences(j).OperationTechniqueIdRef) & qt & " />" & e)
                    Next
                End If

                sw.Write("</CPC>" & e)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes one self-closing CTR per customer. A and B are always written, and C to M only when
    ''' not empty, in letter order.
    ''' </summary>
    Public Sub WriteCustomers(ByVal sw As StreamWriter)
        If ISO11783_TaskData.Customers IsNot Nothing Then
            For i As Integer = 0 To ISO11783_TaskData.Customers.Length - 1
                sw.Write("<CTR A=" & qt & SECS.Escape(ISO11783_TaskData.Customers(i).CustomerId) & qt _
                         & " B=" & qt & SECS.Escape(ISO11783_TaskData.Customers(i).CustomerDesignator) & qt)
                If ValueExists(ISO11783_TaskData.Customers(i).CustomerFirstName) Then
                    sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Customers(i).CustomerFirstName) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Customers(i).CustomerStreet) Then
                    sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Customers(i).CustomerStreet) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Customers(i).CustomerPOBox) Then
                    sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Customers(i).CustomerPOBox) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Customers(i).CustomerPostalCode) Then
                    sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Customers(i).CustomerPostalCode) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Customers(i).CustomerCity) Then
                    sw.Write(" G=" & qt & SECS.Escape(ISO11783_TaskData.Customers(i).CustomerCity) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Customers(i).CustomerState) Then
                    sw.Write(" H=" & qt & SECS.Escape(ISO11783_TaskData.Customers(i).CustomerState) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Customers(i).CustomerCountry) Then
                    sw.Write(" I=" & qt & SECS.Escape(ISO11783_TaskData.Customers(i).CustomerCountry) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Customers(i).CustomerPhone) Then
                    sw.Write(" J=" & qt & SECS.Escape(ISO11783_TaskData.Customers(i).CustomerPhone) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Customers(i).CustomerMobile) Then
                    sw.Write(" K=" & qt & SECS.Escape(ISO11783_TaskData.Customers(i).CustomerMobile) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Customers(i).CustomerFax) Then
                    sw.Write(" L=" & qt & SECS.Escape(ISO11783_TaskData.Customers(i).CustomerFax) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Customers(i).CustomerEMail) Then
                    sw.Write(" M=" & qt & SECS.Escape(ISO11783_TaskData.Customers(i).CustomerEMail) & qt)
                End If
                sw.Write(" />" & e)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes the whole structure to the named file. StreamWriter(filename) creates the file or
    ''' overwrites an existing one. Using closes the writer even when an exception occurs, so a
    ''' failure part-way leaves a shortened file on disk after the message box.
    ''' </summary>
    Public Sub WriteDefsToFile(ByVal filename As String)
        Try
            'Initialize a new StreamWriter
            Using sw As New StreamWriter(filename)
                ' The declaration says UTF-8, which is the encoding StreamWriter uses when only a
                ' path is given. e adds a CRLF after the declaration and after every element.
                sw.Write("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" & e)
                WriteISO11783_TaskData(sw)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Writes each DVC with its nested DET, DPD, DPT and DVP groups, in the same order ReadDevices
    ''' fills them. Attributes D, F and G of the device are always written, and B, C and E only when
    ''' not empty.
    ''' </summary>
    Public Sub WriteDevices(ByVal sw As StreamWriter)
        If ISO11783_TaskData.Devices IsNot Nothing Then
            For i As Integer = 0 To ISO11783_TaskData.Devices.Length - 1
                sw.Write("<DVC A=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceId) & qt)
                If ValueExists(ISO11783_TaskData.Devices(i).DeviceDesignator) Then
                    sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceDesignator) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Devices(i).DeviceSoftwareVersion) Then
                    sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceSoftwareVersion) & qt)
                End If
                sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).WorkingSetMasterName) & qt)
                If ValueExists(ISO11783_TaskData.Devices(i).DeviceSerialNumber) Then
                    sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceSerialNumber) & qt)
                End If
                sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceStructureLabel) & qt)
                sw.Write(" G=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceLocalizationLabel) & qt & ">" & e)

                ' Each DET is written with an opening and a closing tag, with its DOR references
                ' in between. D is optional, while E and F are always written.
                If ISO11783_TaskData.Devices(i).DeviceElements IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Devices(i).DeviceElements.Length - 1
                        sw.Write("<DET A=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceElements(j).DeviceElementId) & qt _
                             & " B=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceElements(j).DeviceElementObjectId) & qt _
                             & " C=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceElements(j).DeviceElementType) & qt)
                        If ValueExists(ISO11783_TaskData.Devices(i).DeviceElements(j).DeviceElementDesignator) Then
                            sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceElements(j).DeviceElementDesignator) & qt)
                        End If
                        sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceElements(j).deviceElementNumber) & qt _
                            & " F=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceElements(j).parentObjectId) & qt & ">" & e)

                        If ISO11783_TaskData.Devices(i).DeviceElements(j).DeviceObjectReferences IsNot Nothing Then
                            For k As Integer = 0 To ISO11783_TaskData.Devices(i).DeviceElements(j).DeviceObjectReferences.Length - 1
                                sw.Write("<DOR A=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceElements(j).DeviceObjectReferences(k).DeviceObjectId) & qt & " />" & e)
                            Next
                        End If

                        sw.Write("</DET>" & e)
                    Next
                End If

                ' DPD elements are self-closing. A to D are always written, and E and F only when
                ' not empty.
                If ISO11783_TaskData.Devices(i).DeviceProcessData IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Devices(i).DeviceProcessData.Length - 1
                        sw.Write("<DPD A=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceProcessData(j).DeviceProcessDataObjectId) & qt _
                                    & " B=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceProcessData(j).DeviceProcessDataDDI) & qt _
                                    & " C=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceProcessData(j).DeviceProcessDataProperty) & qt _
                                    & " D=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceProcessData(j).DeviceProcessDataTriggerMethods) & qt)
                        If ValueExists(ISO11783_TaskData.Devices(i).DeviceProcessData(j).DeviceProcessDataDesignator) Then
                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceProcessData(j).DeviceProcessDataDesignator) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Devices(i).DeviceProcessData(j).DeviceValuePresentationObjectId) Then
                            sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceProcessData(j).DeviceValuePresentationObjectId) & qt)
                        End If
                        sw.Write(" />" & e)
                    Next
                End If

                ' DPT elements are self-closing. A to C are always written, and D and E only when
                ' not empty.
                If ISO11783_TaskData.Devices(i).DeviceProperties IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Devices(i).DeviceProperties.Length - 1
                        sw.Write("<DPT A=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceProperties(j).DevicePropertyObjectId) & qt _
                                      & " B=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceProperties(j).DevicePropertyDDI) & qt _
                                      & " C=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceProperties(j).DevicePropertyValue) & qt)
                        If ValueExists(ISO11783_TaskData.Devices(i).DeviceProperties(j).DevicePropertyDesignator) Then
                            sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceProperties(j).DevicePropertyDesignator) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Devices(i).DeviceProperties(j).DeviceValuePresentationObjectId) Then
                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceProperties(j).DeviceValuePresentationObjectId) & qt)
                        End If
                        sw.Write(" />" & e)
                    Next
                End If

                ' DVP elements are self-closing. A to D are always written, and E only when not
                ' empty.
                If ISO11783_TaskData.Devices(i).DeviceValuePresentations IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Devices(i).DeviceValuePresentations.Length - 1
                        sw.Write("<DVP A=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceValuePresentations(j).DeviceValuePresentationObjectId) & qt _
                                    & " B=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceValuePresentations(j).Offset) & qt _
                                    & " C=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceValuePresentations(j).Scale) & qt _
                                    & " D=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceValuePresentations(j).NumberOfDecimals) & qt)
                        If ValueExists(ISO11783_TaskData.Devices(i).DeviceValuePresentations(j).UnitDesignator) Then
                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Devices(i).DeviceValuePresentations(j).UnitDesignator) & qt)
                        End If
                        sw.Write(" />" & e)
                    Next
                End If

                sw.Write("</DVC>" & e)
            Next
        End If
    End Sub
    Public Sub WriteFarms(ByVal sw As StreamWriter)
        If ISO11783_TaskData.Farms IsNot Nothing Then
            For i As Integer = 0 To ISO11783_TaskData.Farms.Length - 1
                sw.Write("<FRM A=" & qt & SECS.Escape(ISO11783_TaskData.Farms(i).FarmId) & qt _
                         & " B=" & qt & SECS.Escape(ISO11783_TaskData.Farms(i).FarmDesignator) & qt)
                If ValueExists(ISO11783_TaskData.Farms(i).FarmStreet) Then
                    sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Farms(i).FarmStreet) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Farms(i).FarmPOBox) Then
                    sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Farms(i).FarmPOBox) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Farms(i).FarmPostalCode) Then
                    sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Farms(i).FarmPostalCode) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Farms(i).FarmCity) Then
                    sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Farms(i).FarmCity) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Farms(i).FarmState) Then
                    sw.Write(" G=" & qt & SECS.Escape(ISO11783_TaskData.Farms(i).FarmState) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Farms(i).FarmCountry) Then
                    sw.Write(" H=" & qt & SECS.Escape(ISO11783_TaskData.Farms(i).FarmCountry) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Farms(i).CustomeridRef) Then
                    sw.Write(" I=" & qt & SECS.Escape(ISO11783_TaskData.Farms(i).CustomeridRef) & qt)
                End If
                sw.Write(" />" & e)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes the root element, then calls the section writers in the same order that
    ''' ReadISO11783_TaskData reads them. No XFR element is written, so the contents of external
    ''' files merged during reading appear inline in the output. TaskControllerManufacturer and
    ''' TaskControllerVersion are the only optional root attributes.
    ''' </summary>
    Public Sub WriteISO11783_TaskData(ByVal sw As StreamWriter)
        sw.Write("<ISO11783_TaskData VersionMajor=" & qt & SECS.Escape(ISO11783_TaskData.VersionMajor) & qt _
                 & " VersionMinor=" & qt & SECS.Escape(ISO11783_TaskData.VersionMinor) & qt _
                 & " ManagementSoftwareManufacturer=" & qt & SECS.Escape(ISO11783_TaskData.ManagementSoftwareManufacturer) & qt _
                 & " ManagementSoftwareVersion=" & qt & SECS.Escape(ISO11783_TaskData.ManagementSoftwareVersion) & qt)
        If ValueExists(ISO11783_TaskData.TaskControllerManufacturer) Then
            sw.Write(" TaskControllerManufacturer=" & qt & SECS.Escape(ISO11783_TaskData.TaskControllerManufacturer) & qt)
        End If
        If ValueExists(ISO11783_TaskData.TaskControllerVersion) Then
            sw.Write(" TaskControllerVersion=" & qt & SECS.Escape(ISO11783_TaskData.TaskControllerVersion) & qt)
        End If
        sw.Write(" DataTransferOrigin=" & qt & SECS.Escape(ISO11783_TaskData.DataTransferOrigin) & qt & ">" & e)
        ' Each writer below emits nothing when its array is Nothing, so a section with no entries
        ' leaves no trace in the output.
        WriteCodedComments(sw)
        WriteCodedCommentGroups(sw)
        WriteColourLegends(sw)
        WriteCropTypes(sw)
        WriteCulturalPractices(sw)

        WriteCustomers(sw)
        WriteFarms(sw)
        WriteDevices(sw)
        WriteOperationTechniques(sw)
        WritePartfields(sw)
        WriteProducts(sw)
        WriteProductGroups(sw)
        WriteTasks(sw)
        WriteValuePresentations(sw)
        WriteWorkers(sw)
        ' The closing tag is written only after every section, so an exception from any writer
        ' leaves the root element unclosed in the partly written file.
        sw.Write("</ISO11783_TaskData>" & e)
    End Sub
    ''' <summary>
    ''' Writes one self-closing OTQ per technique, with both attributes always present.
    ''' </summary>
    Public Sub WriteOperationTechniques(ByVal sw As StreamWriter)
        If ISO11783_TaskData.OperationTechniques IsNot Nothing Then
            For i As Integer = 0 To ISO11783_TaskData.OperationTechniques.Length - 1
                sw.Write("<OTQ A=" & qt & SECS.Escape(ISO11783_TaskData.OperationTechniques(i).OperationTechniqueId) & qt _
                         & " B=" & qt & SECS.Escape(ISO11783_TaskData.OperationTechniques(i).OperationTechniqueDesignator) & qt & " />" & e)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes each PFD with A, C and D always present, then its PLN, LSG and PNT groups in that
    ''' order. The nesting is polygon, then linestring, then point, matching what ReadPartfields
    ''' builds.
    ''' </summary>
    Public Sub WritePartfields(ByVal sw As StreamWriter)
        If ISO11783_TaskData.Partfields IsNot Nothing Then
            For i As Integer = 0 To ISO11783_TaskData.Partfields.Length - 1
                sw.Write("<PFD A=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).PartfieldId) & qt)
                If ValueExists(ISO11783_TaskData.Partfields(i).PartfieldCode) Then
                    sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).PartfieldCode) & qt)
                End If
                sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).PartfieldDesignator) & qt _
                         & " D=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).PartfieldArea) & qt)
                If ValueExists(ISO11783_TaskData.Partfields(i).CustomerIdRef) Then
                    sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).CustomerIdRef) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Partfields(i).FarmIdRef) Then
                    sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).FarmIdRef) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Partfields(i).CropTypeIdRef) Then
                    sw.Write(" G=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).CropTypeIdRef) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Partfields(i).CropVarietyIdRef) Then
                    sw.Write(" H=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).CropVarietyIdRef) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Partfields(i).FieldIdRef) Then
                    sw.Write(" I=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).FieldIdRef) & qt)
                End If
                sw.Write(">" & e)

                ' Each polygon holds its own linestrings, and each of those holds its points,
                ' giving three nested loops over j, k and l.
                If ISO11783_TaskData.Partfields(i).Polygons IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Partfields(i).Polygons.Length - 1
                        sw.Write("<PLN A=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Polygons(j).PolygonType) & qt)
                        If ValueExists(ISO11783_TaskData.Partfields(i).Polygons(j).PolygonDesignator) Then
                            sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Polygons(j).PolygonDesignator) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Partfields(i).Polygons(j).PolygonArea) Then
                            sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Polygons(j).PolygonArea) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Partfields(i).Polygons(j).PolygonColour) Then
                            sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Polygons(j).PolygonColour) & qt)
                        End If
                        sw.Write(">" & e)

                        If ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings IsNot Nothing Then
                            For k As Integer = 0 To ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings.Length - 1
                                sw.Write("<LSG A=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).LinestringType) & qt)
                                If ValueExists(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).LinestringDesignator) Then
                                    sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).LinestringDesignator) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).LinestringWidth) Then
                                    sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).LinestringWidth) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).LinestringLength) Then
                                    sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).LinestringLength) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).LinestringColour) Then
                                    sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).LinestringColour) & qt)
                                End If
                                sw.Write(">" & e)

                                If ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).Points IsNot Nothing Then
                                    For l = 0 To ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).Points.Length - 1
                                        sw.Write("<PNT A=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).Points(l).PointType) & qt)
                                        If ValueExists(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).Points(l).PointDesignator) Then
                                            sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).Points(l).PointDesignator) & qt)
                                        End If
                                        ' C and D, the north and east positions, are always
                                        ' written for a point; B, E and F only when not empty.
                                        sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).Points(l).PositionNorth) & qt _
                                            & " D=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).Points(l).PositionEast) & qt)
                                        If ValueExists(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).Points(l).PositionUp) Then
                                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).Points(l).PositionUp) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).Points(l).PointColour) Then
                                            sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Polygons(j).Linestrings(k).Points(l).PointColour) & qt)
                                        End If
                                        sw.Write(" />" & e)
                                    Next
                                End If

                                sw.Write("</LSG>" & e)
                            Next
                        End If

                        sw.Write("</PLN>" & e)
                    Next
                End If

                ' Linestrings held directly by the partfield, written after all polygons and
                ' before the partfield's own points.
                If ISO11783_TaskData.Partfields(i).Linestrings IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Partfields(i).Linestrings.Length - 1
                        sw.Write("<LSG A=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Linestrings(j).LinestringType) & qt)
                        If ValueExists(ISO11783_TaskData.Partfields(i).Linestrings(j).LinestringDesignator) Then
                            sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Linestrings(j).LinestringDesignator) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Partfields(i).Linestrings(j).LinestringWidth) Then
                            sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Linestrings(j).LinestringWidth) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Partfields(i).Linestrings(j).LinestringLength) Then
                            sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Linestrings(j).LinestringLength) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Partfields(i).Linestrings(j).LinestringColour) Then
                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Linestrings(j).LinestringColour) & qt)
                        End If
                        sw.Write(">" & e)

                        If ISO11783_TaskData.Partfields(i).Linestrings(j).Points IsNot Nothing Then
                            For k As Integer = 0 To ISO11783_TaskData.Partfields(i).Linestrings(j).Points.Length - 1
                                sw.Write("<PNT A=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Linestrings(j).Points(k).PointType) & qt)
                                If ValueExists(ISO11783_TaskData.Partfields(i).Linestrings(j).Points(k).PointDesignator) Then
                                    sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Linestrings(j).Points(k).PointDesignator) & qt)
                                End If
                                sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Linestrings(j).Points(k).PositionNorth) & qt _
                                    & " D=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Linestrings(j).Points(k).PositionEast) & qt)
                                If ValueExists(ISO11783_TaskData.Partfields(i).Linestrings(j).Points(k).PositionUp) Then
                                    sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Linestrings(j).Points(k).PositionUp) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Partfields(i).Linestrings(j).Points(k).PointColour) Then
                                    sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Linestrings(j).Points(k).PointColour) & qt)
                                End If
                                sw.Write("/>" & e)
                            Next
                        End If

                        sw.Write("</LSG>" & e)
                    Next
                End If

                ' Points held directly by the partfield, written last inside the PFD element.
                If ISO11783_TaskData.Partfields(i).Points IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Partfields(i).Points.Length - 1
                        sw.Write("<PNT A=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Points(j).PointType) & qt)
                        If ValueExists(ISO11783_TaskData.Partfields(i).Points(j).PointDesignator) Then
                            sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Points(j).PointDesignator) & qt)
                        End If
                        sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Points(j).PositionNorth) & qt _
                            & " D=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Points(j).PositionEast) & qt)
                        If ValueExists(ISO11783_TaskData.Partfields(i).Points(j).PositionUp) Then
                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Points(j).PositionUp) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Partfields(i).Points(j).PointColour) Then
                            sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Partfields(i).Points(j).PointColour) & qt)
                        End If
                        sw.Write("/>" & e)
                    Next
                End If
                sw.Write("</PFD>" & e)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes one self-closing PGP per group, with both attributes always present.
    ''' </summary>
    Public Sub WriteProductGroups(ByVal sw As StreamWriter)
        If ISO11783_TaskData.ProductGroups IsNot Nothing Then
            For i As Integer = 0 To ISO11783_TaskData.ProductGroups.Length - 1
                sw.Write("<PGP A=" & qt & SECS.Escape(ISO11783_TaskData.ProductGroups(i).ProductGroupId) & qt _
                         & " B=" & qt & SECS.Escape(ISO11783_TaskData.ProductGroups(i).ProductGroupDesignator) & qt & " />" & e)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes one self-closing PDT per product. A and B are always written, and C to E only when
    ''' not empty.
    ''' </summary>
    Public Sub WriteProducts(ByVal sw As StreamWriter)
        If ISO11783_TaskData.Products IsNot Nothing Then
            For i As Integer = 0 To ISO11783_TaskData.Products.Length - 1
                sw.Write("<PDT A=" & qt & SECS.Escape(ISO11783_TaskData.Products(i).ProductId) & qt _
                                     & " B=" & qt & SECS.Escape(ISO11783_TaskData.Products(i).ProductDesignator) & qt)
                If ValueExists(ISO11783_TaskData.Products(i).ProductGroupIdRef) Then
                    sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Products(i).ProductGroupIdRef) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Products(i).ValuePresentationIdRef) Then
                    sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Products(i).ValuePresentationIdRef) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Products(i).AmountDDI) Then
                    sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Products(i).AmountDDI) & qt)
                End If
                sw.Write(" />" & e)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes each TSK with A and G always present, then its nested groups in the order ReadTasks
    ''' reads them: TZN, TIM, OTP, WAN, DAN, CNN, PAN, DLT, CAN, TLG, GRD.
    ''' </summary>
    Public Sub WriteTasks(ByVal sw As StreamWriter)
        If ISO11783_TaskData.Tasks IsNot Nothing Then
            For i As Integer = 0 To ISO11783_TaskData.Tasks.Length - 1
                sw.Write("<TSK A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TaskId) & qt)
                If ValueExists(ISO11783_TaskData.Tasks(i).TaskDesignator) Then
                    sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TaskDesignator) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Tasks(i).CustomerIdRef) Then
                    sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CustomerIdRef) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Tasks(i).FarmIdRef) Then
                    sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).FarmIdRef) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Tasks(i).PartfieldIdRef) Then
                    sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).PartfieldIdRef) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Tasks(i).ResponsibleWorkerIdRef) Then
                    sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ResponsibleWorkerIdRef) & qt)
                End If
                sw.Write(" G=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TaskStatus) & qt)
                If ValueExists(ISO11783_TaskData.Tasks(i).DefaultTreatmentZoneCode) Then
                    sw.Write(" H=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DefaultTreatmentZoneCode) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Tasks(i).PositionLostTreatmentZoneCode) Then
                    sw.Write(" I=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).PositionLostTreatmentZoneCode) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Tasks(i).OutOfFieldTreatmentZoneCode) Then
                    sw.Write(" J=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).OutOfFieldTreatmentZoneCode) & qt)
                End If
                sw.Write(">" & e)

                ' Each TZN holds its polygons, including their linestrings and points, followed by
                ' its process data variables.
                If ISO11783_TaskData.Tasks(i).TreatmentZones IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Tasks(i).TreatmentZones.Length - 1
                        sw.Write("<TZN A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).TreatmentZoneCode) & qt)
                        If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).TreatmentZoneDesignator) Then
                            sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).TreatmentZoneDesignator) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).TreatmentZoneColour) Then
                            sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).TreatmentZoneColour) & qt)
                        End If
                        sw.Write(" >" & e)

                        If ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons IsNot Nothing Then
                            For k As Integer = 0 To ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons.Length - 1
                                sw.Write("<PLN A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).PolygonType) & qt)
                                If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).PolygonDesignator) Then
                                    sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).PolygonDesignator) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).PolygonArea) Then
                                    sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).PolygonArea) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).PolygonColour) Then
                                    sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).PolygonColour) & qt)
                                End If
                                sw.Write(">" & e)

                                If ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings IsNot Nothing Then
                                    For l As Integer = 0 To ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings.Length - 1
                                        sw.Write("<LSG A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).LinestringType) & qt)
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).LinestringDesignator) Then
                                            sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).LinestringDesignator) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).LinestringWidth) Then
                                            sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).LinestringWidth) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).LinestringLength) Then
                                            sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).LinestringLength) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).LinestringColour) Then
                                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).LinestringColour) & qt)
                                        End If
                                        sw.Write(">" & e)
                                        If ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).Points IsNot Nothing Then
                                            For m As Integer = 0 To ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).Points.Length - 1
                                                sw.Write("<PNT A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).Points(m).PointType) & qt)
                                                If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).Points(m).PointDesignator) Then
                                                    sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).Points(m).PointDesignator) & qt)
                                                End If
                                                sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).Points(m).PositionNorth) & qt _
                                                         & " D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).Points(m).PositionEast) & qt)
                                                If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).Points(m).PositionUp) Then
                                                    sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).Points(m).PositionUp) & qt)
                                                End If
                                                If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).Points(m).PointColour) Then
                                                    sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).Polygons(k).Linestrings(l).Points(m).PointColour) & qt)
                                                End If
                                                sw.Write(" />" & e)
                                            Next
                                        End If
                                        sw.Write("</LSG>" & e)
                                    Next
                                End If

                                sw.Write("</PLN>" & e)
                            Next
                        End If

                        ' PDV attributes A and B are always written, and C to E only when not
                        ' empty.
                        If ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables IsNot Nothing Then
                            For k As Integer = 0 To ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables.Length - 1
                                sw.Write("<PDV A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ProcessDataDDI) & qt _
                                        & " B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ProcessDataValue) & qt)
                                If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ProductIdRef) Then
                                    sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ProductIdRef) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).DeviceElementIdRef) Then
                                    sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).DeviceElementIdRef) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ValuePresentationIdRef) Then
                                    sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ValuePresentationIdRef) & qt)
                                End If
                                ' The tag is closed according to whether children exist. A PDV
                                ' whose children array is Nothing is written self-closing. One
                                ' with two children is written as an opening tag, two self-closing
                                ' child PDV lines, then </PDV>.
                                If ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ProcessDataVariableChildren IsNot Nothing Then
                                    sw.Write(">" & e)
                                    For l As Integer = 0 To ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ProcessDataVariableChildren.Length - 1
                                        sw.Write("<PDV A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ProcessDataVariableChildren(l).ProcessDataDDI) & qt _
                                                & " B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ProcessDataVariableChildren(l).ProcessDataValue) & qt)
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ProcessDataVariableChildren(l).ProductIdRef) Then
                                            sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ProcessDataVariableChildren(l).ProductIdRef) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ProcessDataVariableChildren(l).DeviceElementIdRef) Then
                                            sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ProcessDataVariableChildren(l).DeviceElementIdRef) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ProcessDataVariableChildren(l).ValuePresentationIdRef) Then
                                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TreatmentZones(j).ProcessDataVariables(k).ProcessDataVariableChildren(l).ValuePresentationIdRef) & qt)
                                        End If
                                        sw.Write(" />" & e)
                                    Next
                                    sw.Write("</PDV>" & e)
                                Else
                                    sw.Write(" />" & e)
                                End If
                            Next

                        End If
                        sw.Write("</TZN>" & e)
                    Next
                End If

                ' TIM elements directly under the task. A, B and C are optional here, while D is
                ' always written, followed by positions and data-log values.
                If ISO11783_TaskData.Tasks(i).Times IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Tasks(i).Times.Length - 1
                        sw.Write("<TIM")
                        If ValueExists(ISO11783_TaskData.Tasks(i).Times(j).Start) Then
                            sw.Write(" A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).Start) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).Times(j).DoStop) Then
                            sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).DoStop) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).Times(j).Duration) Then
                            sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).Duration) & qt)
                        End If
                        sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).Type) & qt & ">" & e)

                        If ISO11783_TaskData.Tasks(i).Times(j).Postions IsNot Nothing Then
                            For k As Integer = 0 To ISO11783_TaskData.Tasks(i).Times(j).Postions.Length - 1
                                sw.Write("<PTN A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).PositionNorth) & qt _
                                             & " B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).PositionEast) & qt)
                                If ValueExists(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).PositionUp) Then
                                    sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).PositionUp) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).PositionStatus) Then
                                    sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).PositionStatus) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).PDOP) Then
                                    sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).PDOP) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).HDOP) Then
                                    sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).HDOP) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).NumberOfSatellites) Then
                                    sw.Write(" G=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).NumberOfSatellites) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).GpsUtcTime) Then
                                    sw.Write(" H=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).GpsUtcTime) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).GpsUtcDate) Then
                                    sw.Write(" I=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).Postions(k).GpsUtcDate) & qt)
                                End If
                                sw.Write(" />" & e)
                            Next
                        End If

                        ' DLV elements are self-closing. A, B and C are always written, and D to F
                        ' only when not empty.
                        If ISO11783_TaskData.Tasks(i).Times(j).DataLogValues IsNot Nothing Then
                            For k = 0 To ISO11783_TaskData.Tasks(i).Times(j).DataLogValues.Length - 1
                                sw.Write("<DLV A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).DataLogValues(k).ProcessDataDdi) & qt _
                                        & " B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).DataLogValues(k).ProcessDataValue) & qt _
                                        & " C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).DataLogValues(k).DeviceElementIdRef) & qt)
                                If ValueExists(ISO11783_TaskData.Tasks(i).Times(j).DataLogValues(k).DataLogPgn) Then
                                    sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).DataLogValues(k).DataLogPgn) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).Times(j).DataLogValues(k).DataLogPgnStartBit) Then
                                    sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).DataLogValues(k).DataLogPgnStartBit) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).Times(j).DataLogValues(k).DataLogPgnStopBit) Then
                                    sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Times(j).DataLogValues(k).DataLogPgnStopBit) & qt)
                                End If
                                sw.Write(" />" & e)
                            Next
                        End If


                        sw.Write("</TIM>" & e)
                    Next

                End If

                ' OTP elements are self-closing. A is always written, and B only when not empty.
                If ISO11783_TaskData.Tasks(i).OperTechPractices IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Tasks(i).OperTechPractices.Length - 1
                        sw.Write("<OTP A= " & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).OperTechPractices(j).CulturalPracticeIdRef) & qt)
                        If ValueExists(ISO11783_TaskData.Tasks(i).OperTechPractices(j).OperationTechniqueIdRef) Then
                            sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).OperTechPractices(j).OperationTechniqueIdRef) & qt)
                        End If
                        sw.Write(" />" & e)
                    Next
                End If

                ' Each WAN holds its ASP stamps, and each stamp holds its PTN positions.
                If ISO11783_TaskData.Tasks(i).WorkerAllocations IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Tasks(i).WorkerAllocations.Length - 1
                        sw.Write("<WAN A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).WorkerIdRef) & qt & ">" & e)

                        If ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps IsNot Nothing Then
                            For k As Integer = 0 To ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps.Length - 1
                                sw.Write("<ASP ")
                                If ValueExists(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Started) Then
                                    sw.Write(" A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Started) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Stopped) Then
                                    sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Stopped) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Duration) Then
                                    sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Duration) & qt)
                                End If
                                ' Type, attribute D, is always written for a stamp, and the stamp
                                ' always gets an opening and a closing tag, even with no
                                ' positions.
                                sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Type) & qt & ">" & e)
                                If ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions IsNot Nothing Then
                                    For l As Integer = 0 To ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions.Length - 1
                                        sw.Write("<PTN A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions(l).PositionNorth) & qt _
                                                    & " B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions(l).PositionEast) & qt)
                                        If ValueExists(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions(l).PositionUp) Then
                                            sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions(l).PositionUp) & qt)
                                        End If
                                        ' Inside allocation stamps, PositionStatus is written as D
                                        ' even when empty. A position under a TIM leaves D out
                                        ' when it is empty.
                                        sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions(l).PositionStatus) & qt)
                                        If ValueExists(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions(l).PDOP) Then
                                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions(l).PDOP) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions(l).HDOP) Then
                                            sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions(l).HDOP) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions(l).NumberOfSatellites) Then
                                            sw.Write(" G=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions(l).NumberOfSatellites) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions(l).GpsUtcTime) Then
                                            sw.Write(" H=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions(l).GpsUtcTime) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions(l).GpsUtcDate) Then
                                            sw.Write(" I=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).WorkerAllocations(j).AllocationStamps(k).Positions(l).GpsUtcDate) & qt)
                                        End If
                                        sw.Write(" />" & e)
                                    Next
                                End If
                                sw.Write("</ASP>" & e)
                            Next
                        End If
                        sw.Write("</WAN>" & e)
                    Next
                End If

                ' Each DAN is written with A always present and B and C only when not empty, then
                ' its stamps in the same layout as under WAN.
                If ISO11783_TaskData.Tasks(i).DeviceAllocations IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Tasks(i).DeviceAllocations.Length - 1
                        sw.Write("<DAN A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).WorkingSetMasterNameValue) & qt)
                        If ValueExists(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).WorkingSetMasterNameMask) Then
                            sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).WorkingSetMasterNameMask) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).DeviceIdRef) Then
                            sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).DeviceIdRef) & qt)
                        End If
                        sw.Write(">" & e)

                        If ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps IsNot Nothing Then
                            For k As Integer = 0 To ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps.Length - 1
                                sw.Write("<ASP ")
                                If ValueExists(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Started) Then
                                    sw.Write(" A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Started) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Stopped) Then
                                    sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Stopped) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Duration) Then
                                    sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Duration) & qt)
                                End If
                                sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Type) & qt & ">" & e)

                                If ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions IsNot Nothing Then
                                    For l As Integer = 0 To ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions.Length - 1
                                        sw.Write("<PTN A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions(l).PositionNorth) & qt _
                                                    & " B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions(l).PositionEast) & qt)
                                        If ValueExists(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions(l).PositionUp) Then
                                            sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions(l).PositionUp) & qt)
                                        End If
                                        sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions(l).PositionStatus) & qt)
                                        If ValueExists(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions(l).PDOP) Then
                                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions(l).PDOP) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions(l).HDOP) Then
                                            sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions(l).HDOP) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions(l).NumberOfSatellites) Then
                                            sw.Write(" G=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions(l).NumberOfSatellites) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions(l).GpsUtcTime) Then
                                            sw.Write(" H=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions(l).GpsUtcTime) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions(l).GpsUtcDate) Then
                                            sw.Write(" I=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DeviceAllocations(j).AllocationStamps(k).Positions(l).GpsUtcDate) & qt)
                                        End If
                                        sw.Write(" />" & e)
                                    Next
                                End If
                                sw.Write("</ASP>" & e)
                            Next
                        End If
                        sw.Write("</DAN>" & e)
                    Next
                End If

                ' CNN elements are self-closing, with all four attributes always written.
                If ISO11783_TaskData.Tasks(i).Connections IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Tasks(i).Connections.Length - 1
                        sw.Write("<CNN A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Connections(j).DeviceIdRef_0) & qt _
                        & " B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Connections(j).DeviceElementIdRef_0) & qt _
                        & " C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Connections(j).DeviceIdRef_1) & qt _
                        & " D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Connections(j).DeviceElementIdRef_1) & qt & " />" & e)
                    Next
                End If

                ' Each PAN has A always present and B to F only when not empty, then its stamps in
                ' the same layout as under WAN.
                If ISO11783_TaskData.Tasks(i).ProductAllocations IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Tasks(i).ProductAllocations.Length - 1
                        sw.Write("<PAN A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).ProductIdRef) & qt)
                        If ValueExists(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AmountDDI) Then
                            sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AmountDDI) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AmountValue) Then
                            sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AmountValue) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).ProductAllocations(j).TransferMode) Then
                            sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).TransferMode) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).ProductAllocations(j).DeviceElementIdRef) Then
                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).DeviceElementIdRef) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).ProductAllocations(j).ValuePresentationIdRef) Then
                            sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).ValuePresentationIdRef) & qt)
                        End If
                        sw.Write(">" & e)

                        If ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps IsNot Nothing Then
                            For k As Integer = 0 To ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps.Length - 1
                                sw.Write("<ASP ")
                                If ValueExists(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Started) Then
                                    sw.Write(" A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Started) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Stopped) Then
                                    sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Stopped) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Duration) Then
                                    sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Duration) & qt)
                                End If
                                sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Type) & qt & ">" & e)

                                If ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions IsNot Nothing Then
                                    For l As Integer = 0 To ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions.Length - 1
                                        sw.Write("<PTN A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions(l).PositionNorth) & qt _
                                                    & " B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions(l).PositionEast) & qt)
                                        If ValueExists(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions(l).PositionUp) Then
                                            sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions(l).PositionUp) & qt)
                                        End If
                                        sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions(l).PositionStatus) & qt)
                                        If ValueExists(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions(l).PDOP) Then
                                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions(l).PDOP) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions(l).HDOP) Then
                                            sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions(l).HDOP) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions(l).NumberOfSatellites) Then
                                            sw.Write(" G=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions(l).NumberOfSatellites) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions(l).GpsUtcTime) Then
                                            sw.Write(" H=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions(l).GpsUtcTime) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions(l).GpsUtcDate) Then
                                            sw.Write(" I=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).ProductAllocations(j).AllocationStamps(k).Positions(l).GpsUtcDate) & qt)
                                        End If
                                        sw.Write(" />" & e)
                                    Next
                                End If
                                sw.Write("</ASP>" & e)
                            Next
                        End If
                        sw.Write("</PAN>" & e)
                    Next
                End If

                ' DLT elements are self-closing. A and B are always written, and C to L only when
                ' not empty.
                If ISO11783_TaskData.Tasks(i).DataLogTriggers IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Tasks(i).DataLogTriggers.Length - 1
                        sw.Write("<DLT A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogDDI) & qt _
                                & " B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogMethod) & qt)
                        If ValueExists(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogDistanceInterval) Then
                            sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogDistanceInterval) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogTimeInterval) Then
                            sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogTimeInterval) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogThresholdMinimum) Then
                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogThresholdMinimum) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogThresholdMaximum) Then
                            sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogThresholdMaximum) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogThresholdChange) Then
                            sw.Write(" G=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogThresholdChange) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DeviceElementIdRef) Then
                            sw.Write(" H=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DeviceElementIdRef) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).ValuePresentationIdRef) Then
                            sw.Write(" I=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).ValuePresentationIdRef) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogPGN) Then
                            sw.Write(" J=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogPGN) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogPGNStartBit) Then
                            sw.Write(" K=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogPGNStartBit) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogPGNStopBit) Then
                            sw.Write(" L=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).DataLogTriggers(j).DataLogPGNStopBit) & qt)
                        End If
                        sw.Write(" />" & e)
                    Next
                End If

                ' CAN has no attribute that is always written, so an allocation with all three
                ' fields empty comes out as <CAN>, followed by its stamps and the closing tag.
                If ISO11783_TaskData.Tasks(i).CommentAllocations IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Tasks(i).CommentAllocations.Length - 1
                        sw.Write("<CAN")
                        If ValueExists(ISO11783_TaskData.Tasks(i).CommentAllocations(j).CodedCommentIdRef) Then
                            sw.Write(" A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).CodedCommentIdRef) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).CommentAllocations(j).CodedCommentListValueIdRef) Then
                            sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).CodedCommentListValueIdRef) & qt)
                        End If
                        If ValueExists(ISO11783_TaskData.Tasks(i).CommentAllocations(j).FreeCommentText) Then
                            sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).FreeCommentText) & qt)
                        End If
                        sw.Write(">" & e)

                        If ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps IsNot Nothing Then
                            For k As Integer = 0 To ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps.Length - 1
                                sw.Write("<ASP ")
                                If ValueExists(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Started) Then
                                    sw.Write(" A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Started) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Stopped) Then
                                    sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Stopped) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Duration) Then
                                    sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Duration) & qt)
                                End If
                                sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Type) & qt & ">" & e)

                                If ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions IsNot Nothing Then
                                    For l As Integer = 0 To ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions.Length - 1
                                        sw.Write("<PTN A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions(l).PositionNorth) & qt _
                                                & " B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions(l).PositionEast) & qt)
                                        If ValueExists(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions(l).PositionUp) Then
                                            sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions(l).PositionUp) & qt)
                                        End If
                                        sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions(l).PositionStatus) & qt)
                                        If ValueExists(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions(l).PDOP) Then
                                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions(l).PDOP) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions(l).HDOP) Then
                                            sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions(l).HDOP) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions(l).NumberOfSatellites) Then
                                            sw.Write(" G=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions(l).NumberOfSatellites) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions(l).GpsUtcTime) Then
                                            sw.Write(" H=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions(l).GpsUtcTime) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions(l).GpsUtcDate) Then
                                            sw.Write(" I=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).CommentAllocations(j).AllocationStamps(k).Positions(l).GpsUtcDate) & qt)
                                        End If
                                        sw.Write(" />" & e)
                                    Next
                                End If
                                sw.Write("</ASP>" & e)
                            Next
                        End If
                        sw.Write("</CAN>" & e)
                    Next
                End If

                ' Each TLG is written with A and C always present and B only when not empty. Its
                ' TIM elements are written the same way as those directly under the task.
                If ISO11783_TaskData.Tasks(i).TimeLogs IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Tasks(i).TimeLogs.Length - 1
                        sw.Write("<TLG A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).FileName) & qt)
                        If ValueExists(ISO11783_TaskData.Tasks(i).TimeLogs(j).FileLength) Then
                            sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).FileLength) & qt)
                        End If
                        sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).TimeLogType) & qt & ">" & e)

                        If ISO11783_TaskData.Tasks(i).TimeLogs(j).Times IsNot Nothing Then
                            For k As Integer = 0 To ISO11783_TaskData.Tasks(i).TimeLogs(j).Times.Length - 1
                                sw.Write("<TIM")
                                If ValueExists(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Start) Then
                                    sw.Write(" A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Start) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).DoStop) Then
                                    sw.Write(" B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).DoStop) & qt)
                                End If
                                If ValueExists(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Duration) Then
                                    sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Duration) & qt)
                                End If
                                sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Type) & qt & ">" & e)

                                If ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions IsNot Nothing Then
                                    For l As Integer = 0 To ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions.Length - 1
                                        sw.Write("<PTN A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions(l).PositionNorth) & qt _
                                            & " B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions(l).PositionEast) & qt)
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions(l).PositionUp) Then
                                            sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions(l).PositionUp) & qt)
                                        End If
                                        sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions(l).PositionStatus) & qt)
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions(l).PDOP) Then
                                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions(l).PDOP) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions(l).HDOP) Then
                                            sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions(l).HDOP) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions(l).NumberOfSatellites) Then
                                            sw.Write(" G=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions(l).NumberOfSatellites) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions(l).GpsUtcTime) Then
                                            sw.Write(" H=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions(l).GpsUtcTime) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions(l).GpsUtcDate) Then
                                            sw.Write(" I=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).Postions(l).GpsUtcDate) & qt)
                                        End If
                                        sw.Write(" />" & e)
                                    Next
                                End If

                                If ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).DataLogValues IsNot Nothing Then
                                    For l = 0 To ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).DataLogValues.Length - 1
                                        sw.Write("<DLV A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).DataLogValues(l).ProcessDataDdi) & qt _
                                                & " B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).DataLogValues(l).ProcessDataValue) & qt _
                                                & " C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).DataLogValues(l).DeviceElementIdRef) & qt)
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).DataLogValues(l).DataLogPgn) Then
                                            sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).DataLogValues(l).DataLogPgn) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).DataLogValues(l).DataLogPgnStartBit) Then
                                            sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).DataLogValues(l).DataLogPgnStartBit) & qt)
                                        End If
                                        If ValueExists(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).DataLogValues(l).DataLogPgnStopBit) Then
                                            sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).TimeLogs(j).Times(k).DataLogValues(l).DataLogPgnStopBit) & qt)
                                        End If
                                        sw.Write(" />" & e)
                                    Next
                                End If

                                sw.Write("</TIM>" & e)
                            Next
                        End If

                        sw.Write("</TLG>" & e)

                    Next
                End If

                If ISO11783_TaskData.Tasks(i).Grids IsNot Nothing Then
                    For j As Integer = 0 To ISO11783_TaskData.Tasks(i).Grids.Length - 1
                        sw.Write("<GRD A=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Grids(j).GridMinimumNorthPosition) & qt _
                                          & " B=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Grids(j).GridMinimumEastPosition) & qt _
                                          & " C=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Grids(j).GridCellNorthSize) & qt _
                                          & " D=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Grids(j).GridCellEastSize) & qt _
                                          & " E=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Grids(j).GridMaximumColumn) & qt _
                                          & " F=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Grids(j).GridMaximumRow) & qt _
                                          & " G=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Grids(j).Filename) & qt)
                        If ValueExists(ISO11783_TaskData.Tasks(i).Grids(j).Filelength) Then
                            sw.Write(" H=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Grids(j).Filelength) & qt)
                        End If
                        sw.Write(" I=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Grids(j).GridType) & qt)
                        If ValueExists(ISO11783_TaskData.Tasks(i).Grids(j).TreatmentCodeZone) Then
                            sw.Write(" J=" & qt & SECS.Escape(ISO11783_TaskData.Tasks(i).Grids(j).TreatmentCodeZone) & qt)
                        End If
                        sw.Write(" />" & e)
                    Next
                End If

                sw.Write("</TSK>" & e)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes one self-closing VPN per presentation. A to D are always written, and E and F only
    ''' when not empty.
    ''' </summary>
    Public Sub WriteValuePresentations(ByVal sw As StreamWriter)
        If ISO11783_TaskData.ValuePresentations IsNot Nothing Then
            For i As Integer = 0 To ISO11783_TaskData.ValuePresentations.Length - 1
                sw.Write("<VPN A=" & qt & SECS.Escape(ISO11783_TaskData.ValuePresentations(i).ValuePresentationId) & qt _
                             & " B=" & qt & SECS.Escape(ISO11783_TaskData.ValuePresentations(i).Offset) & qt _
                             & " C=" & qt & SECS.Escape(ISO11783_TaskData.ValuePresentations(i).Scale) & qt _
                             & " D=" & qt & SECS.Escape(ISO11783_TaskData.ValuePresentations(i).NumberOfDecimals) & qt)
                If ValueExists(ISO11783_TaskData.ValuePresentations(i).UnitDesignator) Then
                    sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.ValuePresentations(i).UnitDesignator) & qt)
                End If
                If ValueExists(ISO11783_TaskData.ValuePresentations(i).ColourLegendIdRef) Then
                    sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.ValuePresentations(i).ColourLegendIdRef) & qt)
                End If
                sw.Write(" />" & e)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes one self-closing WKR per worker. A and B are always written, and C to M only when not
    ''' empty, in letter order.
    ''' </summary>
    Public Sub WriteWorkers(ByVal sw As StreamWriter)
        If ISO11783_TaskData.Workers IsNot Nothing Then
            For i As Integer = 0 To ISO11783_TaskData.Workers.Length - 1
                sw.Write("<WKR A=" & qt & SECS.Escape(ISO11783_TaskData.Workers(i).WorkerId) & qt _
                             & " B=" & qt & SECS.Escape(ISO11783_TaskData.Workers(i).WorkerDesignator) & qt)
                If ValueExists(ISO11783_TaskData.Workers(i).WorkerFirstName) Then
                    sw.Write(" C=" & qt & SECS.Escape(ISO11783_TaskData.Workers(i).WorkerFirstName) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Workers(i).WorkerStreet) Then
                    sw.Write(" D=" & qt & SECS.Escape(ISO11783_TaskData.Workers(i).WorkerStreet) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Workers(i).WorkerPOBox) Then
                    sw.Write(" E=" & qt & SECS.Escape(ISO11783_TaskData.Workers(i).WorkerPOBox) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Workers(i).WorkerPostalCode) Then
                    sw.Write(" F=" & qt & SECS.Escape(ISO11783_TaskData.Workers(i).WorkerPostalCode) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Workers(i).WorkerCity) Then
                    sw.Write(" G=" & qt & SECS.Escape(ISO11783_TaskData.Workers(i).WorkerCity) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Workers(i).WorkerState) Then
                    sw.Write(" H=" & qt & SECS.Escape(ISO11783_TaskData.Workers(i).WorkerState) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Workers(i).WorkerCountry) Then
                    sw.Write(" I=" & qt & SECS.Escape(ISO11783_TaskData.Workers(i).WorkerCountry) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Workers(i).WorkerPhone) Then
                    sw.Write(" J=" & qt & SECS.Escape(ISO11783_TaskData.Workers(i).WorkerPhone) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Workers(i).WorkerMobile) Then
                    sw.Write(" K=" & qt & SECS.Escape(ISO11783_TaskData.Workers(i).WorkerMobile) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Workers(i).WorkerLicenseNumber) Then
                    sw.Write(" L=" & qt & SECS.Escape(ISO11783_TaskData.Workers(i).WorkerLicenseNumber) & qt)
                End If
                If ValueExists(ISO11783_TaskData.Workers(i).WorkerEmail) Then
                    sw.Write(" M=" & qt & SECS.Escape(ISO11783_TaskData.Workers(i).WorkerEmail) & qt)
                End If
                sw.Write(" />" & e)
            Next
        End If
    End Sub
End Class
