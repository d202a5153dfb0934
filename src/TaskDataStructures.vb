''' <summary>
''' Plain value-type records hold ISO 11783 task data as a tree: ISO11783_TaskData at the root holds
''' arrays of customers, farms, devices, tasks and other entries, and those hold arrays of further
''' structures down to positions, points and logged values. Every field is a String or an array of
''' another structure here, except ExternalFileReference, which holds one ExternalFileContents.
''' Entries refer to each other only through identifier strings in IdRef or ObjectId fields, and
''' nothing here checks that a target exists. Assigning a structure copies its fields, but the
''' copies still share the same arrays.
''' </summary>
Public Structure AllocationStamp
    ' Helper type holding info about start time, duration and position for allocations.

    Public Duration As String
    ''' <summary>
    ''' Left Nothing until assigned, so a stamp can carry no positions at all; readers must check
    ''' for Nothing before taking Length.
    ''' </summary>
    Public Positions() As Position
    ''' <summary>
    ''' Started, Stopped and Duration are three separate strings, so nothing here keeps them
    ''' consistent or checks that the stop time comes after the start time.
    ''' </summary>
    Public Started As String
    Public Stopped As String
    Public Type As String
End Structure

Public Structure CodedComment
    Public CodedCommentDesignator As String
    ''' <summary>
    ''' Holds the CodedCommentGroupId of a CodedCommentGroup entry; the only link is an equal
    ''' string.
    ''' </summary>
    Public CodedCommentGroupIdRef As String
    Public CodedCommentId As String
    ''' <summary>
    ''' CommentAllocation picks one of these entries through CodedCommentListValueIdRef.
    ''' </summary>
    Public CodedCommentListValues() As CodedCommentListValue
    Public CodedCommentScope As String
End Structure

Public Structure CodedCommentGroup
    Public CodedCommentGroupDesignator As String
    Public CodedCommentGroupId As String
End Structure

Public Structure CodedCommentListValue
    Public CodedCommentListValueDesignator As String
    Public CodedCommentListValueId As String
End Structure

Public Structure ColourLegend
    ''' <summary>
    ''' This is the value that ValuePresentation.ColourLegendIdRef holds when it points at this
    ''' legend.
    ''' </summary>
    Public ColourLegengId As String
    ''' <summary>
    ''' Range bounds are not checked for overlap or gaps; DefaultColour is the only colour kept
    ''' outside the ranges.
    ''' </summary>
    Public ColourRanges() As ColourRange
    Public DefaultColour As String
End Structure

Public Structure ColourRange
    Public Colour As String
    ''' <summary>
    ''' Bounds are text, so comparing them as strings gives text order, not numeric order; for
    ''' example "10" sorts before "9".
    ''' </summary>
    Public MaximumValue As String
    Public MinimumValue As String
End Structure

Public Structure CommentAllocation
    ''' <summary>
    ''' Both the coded pair and FreeCommentText can be filled at once, and nothing here makes either
    ''' one required.
    ''' </summary>
    Public AllocationStamps() As AllocationStamp
    Public CodedCommentIdRef As String
    Public CodedCommentListValueIdRef As String
    Public FreeCommentText As String
End Structure

Public Structure Connection
    ''' <summary>
    ''' The two ends of a connection are told apart only by the _0 and _1 suffixes on these four
    ''' strings.
    ''' </summary>
    Public DeviceElementIdRef_0 As String
    Public DeviceElementIdRef_1 As String
    Public DeviceIdRef_0 As String
    Public DeviceIdRef_1 As String
End Structure

Public Structure CropType
    Public CropTypeDesignator As String
    Public CropTypeId As String
    ''' <summary>
    ''' Varieties are nested inside their crop type, and Partfield still names them through separate
    ''' CropTypeIdRef and CropVarietyIdRef strings.
    ''' </summary>
    Public CropVarieties() As CropVariety
End Structure

Public Structure CropVariety
    ''' <summary>
    ''' Identifier string that Partfield.CropVarietyIdRef holds when it points at this variety.
    ''' </summary>
    Public CropVarietId As String
    Public CropVarietyDesignator As String
End Structure

Public Structure CulturePractice
    Public CulturePracticeDesignator As String
    Public CulturePracticeId As String
    ''' <summary>
    ''' Each reference is a one-field structure that holds an OperationTechniqueId string.
    ''' </summary>
    Public OperationTechniqueReferences() As OperationTechniqueReference
End Structure

Public Structure Customer
    Public CustomerCity As String
    Public CustomerCountry As String
    Public CustomerDesignator As String
    Public CustomerEMail As String
    Public CustomerFax As String
    Public CustomerFirstName As String
    Public CustomerId As String
    Public CustomerMobile As String
    Public CustomerPhone As String
    Public CustomerPOBox As String
    Public CustomerPostalCode As String
    Public CustomerState As String
    Public CustomerStreet As String
End Structure

Public Structure DataLogTrigger
    ''' <summary>
    ''' Every trigger setting is text, so an unset field (Nothing) and a zero are told apart only by
    ''' whoever parses these strings.
    ''' </summary>
    Public DataLogDDI As String
    Public DataLogDistanceInterval As String
    Public DataLogMethod As String
    Public DataLogPGN As String
    Public DataLogPGNStartBit As String
    Public DataLogPGNStopBit As String
    Public DataLogThresholdChange As String
    Public DataLogThresholdInterval As String
    Public DataLogThresholdMaximum As String
    Public DataLogThresholdMinimum As String
    Public DataLogTimeInterval As String
    ''' <summary>
    ''' Ties the trigger to a device element by identifier string, not by nesting.
    ''' </summary>
    Public DeviceElementIdRef As String
    Public ValuePresentationIdRef As String
End Structure

Public Structure DataLogValue
    Public DataLogPgn As String
    Public DataLogPgnStartBit As String
    Public DataLogPgnStopBit As String
    Public DeviceElementIdRef As String
    ''' <summary>
    ''' The DDI and the value stay text, so any scaling through a value presentation needs both
    ''' parsed first.
    ''' </summary>
    Public ProcessDataDdi As String
    Public ProcessDataValue As String
End Structure

Public Structure Device
    Public DeviceDesignator As String
    ''' <summary>
    ''' Elements, process data, properties and value presentations sit in separate flat arrays and
    ''' refer to each other through object id strings.
    ''' </summary>
    Public DeviceElements() As DeviceElement
    Public DeviceId As String
    Public DeviceLocalizationLabel As String
    Public DeviceProcessData() As DeviceProcessData
    Public DeviceProperties() As DeviceProperty
    Public DeviceSerialNumber As String
    Public DeviceSoftwareVersion As String
    Public DeviceStructureLabel As String
    Public DeviceValuePresentations() As DeviceValuePresentation
    Public WorkingSetMasterName As String
End Structure

Public Structure DeviceAllocation
    Public AllocationStamps() As AllocationStamp
    Public DeviceIdRef As String
    Public WorkingSetMasterNameMask As String
    Public WorkingSetMasterNameValue As String
End Structure

Public Structure DeviceElement
    Public DeviceElementDesignator As String
    Public DeviceElementId As String
    Public deviceElementNumber As String
    Public DeviceElementObjectId As String
    Public DeviceElementType As String
    ''' <summary>
    ''' Each reference holds a single object id, so resolving it means searching the device's arrays
    ''' for a matching id string.
    ''' </summary>
    Public DeviceObjectReferences() As DeviceObjectReference
    ''' <summary>
    ''' Holds an object id string, so any element hierarchy is a flat array plus links that must be
    ''' matched by string.
    ''' </summary>
    Public parentObjectId As String
End Structure

Public Structure DeviceObjectReference
    Public DeviceObjectId As String
End Structure

Public Structure DeviceProcessData
    Public DeviceProcessDataDDI As String
    Public DeviceProcessDataDesignator As String
    Public DeviceProcessDataObjectId As String
    Public DeviceProcessDataProperty As String
    Public DeviceProcessDataTriggerMethods As String
    ''' <summary>
    ''' Links to a DeviceValuePresentation entry by its DeviceValuePresentationObjectId.
    ''' </summary>
    Public DeviceValuePresentationObjectId As String
End Structure

Public Structure DeviceProperty
    Public DevicePropertyDDI As String
    Public DevicePropertyDesignator As String
    Public DevicePropertyObjectId As String
    Public DevicePropertyValue As String
    Public DeviceValuePresentationObjectId As String
End Structure

Public Structure DeviceValuePresentation
    Public DeviceValuePresentationObjectId As String
    ''' <summary>
    ''' Decimals, Offset and Scale are strings, so presenting a value needs each of them converted
    ''' first.
    ''' </summary>
    Public NumberOfDecimals As String
    Public Offset As String
    Public Scale As String
    Public UnitDesignator As String
End Structure


''' <summary>
''' Holds the same fifteen entry arrays as ISO11783_TaskData but none of its header strings, so
''' entries read from an external file use the same element types.
''' </summary>
Public Structure ExternalFileContents
    Public CodedCommentGroups() As CodedCommentGroup
    Public CodedComments() As CodedComment
    Public ColourLegends() As ColourLegend
    Public CropTypes() As CropType
    Public CulturePractices() As CulturePractice
    Public Customers() As Customer
    Public Devices() As Device
    Public Farms() As Farm
    Public OperationTechniques() As OperationTechnique
    Public Partfields() As Partfield
    Public ProductGroups() As ProductGroup
    Public Products() As Product
    Public Tasks() As Task
    Public ValuePresentations() As ValuePresentation
    Public Workers() As Worker
End Structure

Public Structure ExternalFileReference
    ''' <summary>
    ''' Held by value, so copying an ExternalFileReference copies this structure, while its arrays
    ''' stay shared.
    ''' </summary>
    Public ExternalFileContents As ExternalFileContents
    Public FileName As String
    Public FileType As String
End Structure

Public Structure Farm
    ''' <summary>
    ''' Visual Basic names are case-insensitive, so code may write this field as CustomerIdRef.
    ''' </summary>
    Public CustomeridRef As String
    Public FarmCity As String
    Public FarmCountry As String
    Public FarmDesignator As String
    Public FarmId As String
    Public FarmPOBox As String
    Public FarmPostalCode As String
    Public FarmState As String
    Public FarmStreet As String
End Structure

Public Structure Grid
    ''' <summary>
    ''' Filename and Filelength describe the grid's separate data file; the length stays text.
    ''' </summary>
    Public Filelength As String
    Public Filename As String
    Public GridCellEastSize As String
    Public GridCellNorthSize As String
    ''' <summary>
    ''' Grid counts, cell sizes and minimum positions are all text; any cell position arithmetic
    ''' must parse them first.
    ''' </summary>
    Public GridMaximumColumn As String
    Public GridMaximumRow As String
    Public GridMinimumEastPosition As String
    Public GridMinimumNorthPosition As String
    Public GridType As String
    Public TreatmentCodeZone As String
End Structure


Public Structure ISO11783_TaskData
    Public CodedCommentGroups() As CodedCommentGroup
    Public CodedComments() As CodedComment
    Public ColourLegends() As ColourLegend
    Public CropTypes() As CropType
    Public CulturePractices() As CulturePractice
    Public Customers() As Customer
    ''' <summary>
    ''' Header values about the transfer sit beside the entry arrays as plain strings.
    ''' </summary>
    Public DataTransferOrigin As String
    Public Devices() As Device
    Public Farms() As Farm
    Public ManagementSoftwareManufacturer As String
    Public ManagementSoftwareVersion As String
    Public OperationTechniques() As OperationTechnique
    Public Partfields() As Partfield
    Public ProductGroups() As ProductGroup
    Public Products() As Product
    Public TaskControllerManufacturer As String
    Public TaskControllerVersion As String
    Public Tasks() As Task
    Public ValuePresentations() As ValuePresentation
    ''' <summary>
    ''' Major and minor versions are separate strings, so comparing versions needs numeric parsing
    ''' of each.
    ''' </summary>
    Public VersionMajor As String
    Public VersionMinor As String
    Public Workers() As Worker
End Structure

Public Structure Linestring
    Public LinestringColour As String
    Public LinestringDesignator As String
    Public LinestringLength As String
    Public LinestringType As String
    Public LinestringWidth As String
    ''' <summary>
    ''' Points keep the order of the array; nothing here closes a line or removes duplicate points.
    ''' </summary>
    Public Points() As Point
End Structure

Public Structure OperTechPractice
    ''' <summary>
    ''' Joins one cultural practice to one operation technique through two identifier strings.
    ''' </summary>
    Public CulturalPracticeIdRef As String
    Public OperationTechniqueIdRef As String
End Structure

Public Structure OperationTechnique
    Public OperationTechniqueDesignator As String
    Public OperationTechniqueId As String
End Structure

Public Structure OperationTechniqueReference
    Public OperationTechniqueIdRef As String
End Structure

Public Structure Partfield
    Public CropTypeIdRef As String
    Public CropVarietyIdRef As String
    Public CustomerIdRef As String
    Public FarmIdRef As String
    Public FieldIdRef As String
    ''' <summary>
    ''' Field geometry can come as linestrings, points and polygons together, each array left
    ''' Nothing when absent.
    ''' </summary>
    Public Linestrings() As Linestring
    Public PartfieldArea As String
    Public PartfieldCode As String
    Public PartfieldDesignator As String
    Public PartfieldId As String
    Public Points() As Point
    Public Polygons() As Polygon
End Structure

Public Structure Point
    Public PointColour As String
    Public PointDesignator As String
    Public PointType As String
    ''' <summary>
    ''' Coordinates stay text, and no unit or reference system is fixed by these types.
    ''' </summary>
    Public PositionEast As String
    Public PositionNorth As String
    Public PositionUp As String
End Structure

Public Structure Polygon
    ''' <summary>
    ''' The outline of a polygon is kept as linestrings, so a polygon with Nothing here has no
    ''' shape.
    ''' </summary>
    Public Linestrings() As Linestring
    Public PolygonArea As String
    Public PolygonColour As String
    Public PolygonDesignator As String
    Public PolygonType As String
End Structure

Public Structure Position
    ''' <summary>
    ''' Date and time are kept as two strings and must be joined by the reader to get one moment.
    ''' </summary>
    Public GpsUtcDate As String
    Public GpsUtcTime As String
    Public HDOP As String
    Public NumberOfSatellites As String
    Public PDOP As String
    Public PositionEast As String
    Public PositionNorth As String
    Public PositionStatus As String
    Public PositionUp As String
End Structure

Public Structure ProcessDataVariable
    Public DeviceElementIdRef As String
    Public ProcessDataDDI As String
    Public ProcessDataValue As String
    ''' <summary>
    ''' Children repeat the parent's fields but hold no children of their own, so the nesting is
    ''' only two levels deep.
    ''' </summary>
    Public ProcessDataVariableChildren() As ProcessDataVariableChild
    Public ProductIdRef As String
    Public ValuePresentationIdRef As String
End Structure

Public Structure ProcessDataVariableChild
    Public DeviceElementIdRef As String
    Public ProcessDataDDI As String
    Public ProcessDataValue As String
    Public ProductIdRef As String
    Public ValuePresentationIdRef As String
End Structure

Public Structure Product
    Public AmountDDI As String
    Public ProductDesignator As String
    Public ProductGroupIdRef As String
    Public ProductId As String
    Public ValuePresentationIdRef As String
End Structure

Public Structure ProductAllocation
    Public AllocationStamps() As AllocationStamp
    ''' <summary>
    ''' Amount and its DDI are text, and the product is named by ProductIdRef rather than nested.
    ''' </summary>
    Public AmountDDI As String
    Public AmountValue As String
    Public DeviceElementIdRef As String
    Public ProductIdRef As String
    Public TransferMode As String
    Public ValuePresentationIdRef As String
End Structure

Public Structure ProductGroup
    Public ProductGroupDesignator As String
    Public ProductGroupId As String
End Structure

Public Structure Task
    Public CommentAllocations() As CommentAllocation
    Public Connections() As Connection
    Public CustomerIdRef As String
    Public DataLogTriggers() As DataLogTrigger
    ''' <summary>
    ''' The three zone code fields name TreatmentZone entries by matching TreatmentZoneCode strings.
    ''' </summary>
    Public DefaultTreatmentZoneCode As String
    Public DeviceAllocations() As DeviceAllocation
    Public FarmIdRef As String
    Public Grids() As Grid
    Public OperTechPractices() As OperTechPractice
    Public OutOfFieldTreatmentZoneCode As String
    Public PartfieldIdRef As String
    Public PositionLostTreatmentZoneCode As String
    Public ProductAllocations() As ProductAllocation
    Public ResponsibleWorkerIdRef As String
    Public TaskDesignator As String
    Public TaskId As String
    Public TaskStatus As String
    ''' <summary>
    ''' Time entries can sit directly on the task in Times and also inside each TimeLog, so readers
    ''' may need to walk both.
    ''' </summary>
    Public TimeLogs() As TimeLog
    Public Times() As Time
    Public TreatmentZones() As TreatmentZone
    Public WorkerAllocations() As WorkerAllocation
End Structure

Public Structure Time
    Public DataLogValues() As DataLogValue
    ''' <summary>
    ''' Start, DoStop and Duration are separate strings, so nothing keeps them consistent.
    ''' </summary>
    Public DoStop As String
    Public Duration As String
    ''' <summary>
    ''' The field is named Postions, and code that uses it must spell it that way.
    ''' </summary>
    Public Postions() As Position
    Public Start As String
    Public Type As String
End Structure

Public Structure TimeLog
    ''' <summary>
    ''' FileName and FileLength describe the log's data file, kept as text beside its Times array.
    ''' </summary>
    Public FileLength As String
    Public FileName As String
    Public TimeLogType As String
    Public Times() As Time
End Structure

Public Structure TreatmentZone
    Public Polygons() As Polygon
    ''' <summary>
    ''' Process data variables listed here belong to this zone, which other fields find through
    ''' TreatmentZoneCode.
    ''' </summary>
    Public ProcessDataVariables() As ProcessDataVariable
    Public TreatmentZoneCode As String
    Public TreatmentZoneColour As String
    Public TreatmentZoneDesignator As String
End Structure

Public Structure ValuePresentation
    ''' <summary>
    ''' Names a ColourLegend by its ColourLegengId string.
    ''' </summary>
    Public ColourLegendIdRef As String
    Public NumberOfDecimals As String
    Public Offset As String
    Public Scale As String
    Public UnitDesignator As String
    Public ValuePresentationId As String
End Structure

Public Structure Worker
    Public WorkerCity As String
    Public WorkerCountry As String
    Public WorkerDesignator As String
    Public WorkerEmail As String
    Public WorkerFirstName As String
    Public WorkerId As String
    Public WorkerLicenseNumber As String
    Public WorkerMobile As String
    Public WorkerPhone As String
    Public WorkerPOBox As String
    Public WorkerPostalCode As String
    Public WorkerState As String
    Public WorkerStreet As String
End Structure

Public Structure WorkerAllocation
    ''' <summary>
    ''' Each stamp can record when and where the worker was allocated, and the worker is named only
    ''' by WorkerIdRef.
    ''' </summary>
    Public AllocationStamps() As AllocationStamp
    Public WorkerIdRef As String
End Structure
