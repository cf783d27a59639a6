' Lists the field names of the HEM spatial data set as members of a single enumeration,
' ehem_FieldName, in the DataObjects namespace, so that code can refer to a field by a typed
' value.
Namespace DataObjects
    ''' <summary>
    ''' Defines all of the fields within the HEM spatial data set.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ehem_FieldName
        ''' <summary>
        ''' Because it is declared first, None has the value 0, which is also what an unassigned
        ''' ehem_FieldName variable holds.
        ''' </summary>
        None
        ' Feature Layer Fields ****************************************************
        ID
        ''' <summary>
        ''' Member values are implicit and follow declaration order (None is 0, ID 1, OBJECTID 2,
        ''' SHAPE 3), so inserting or reordering a member changes the number of every member after
        ''' it.
        ''' </summary>
        OBJECTID
        SHAPE
        SHAPE_AREA
        SHAPE_LENGTH
        ADDRESS
        ADDRESSTYPE
        AREASQKM
        ATTRIBUTEACCURACYREPORT
        BEGINNINGDATE
        CALENDARDATE
        CHANGECODE
        CITY
        COMID
        COMMENTS
        COMPLETENESSREPORT
        CONTACTEMAILADDRESS
        CONTACTINSTRUCTIONS
        CONTACTORGANIZATION
        CONTACTVOICETELEPHONE
        CONTINUOUS_YN
        DATASETCREDIT
        ENDINGDATE
        ELEVATION
        ENABLED
        EVENTDATE
        EVENTOFFSET
        EVENT_NAME
        ''' <summary>
        ''' EVENTTYPE and EVENT_TYPE are separate members with different values, and their names
        ''' differ only by the underscore, so take care not to swap one for the other.
        ''' </summary>
        EVENTTYPE
        EVENT_TYPE
        FCODE
        FDATE
        FEATURECLASSREF
        FEATURECOMID
        FEATUREDETAILURL
        FEATURE_PERMANENT_IDENTIFIER
        FLOWDIR
        FMEASURE
        FREACHCODE
        FTYPE
        GNIS_ID
        GNIS_NAME
        HEMCAC
        HEMDIST1
        HEMDIST2
        HEMIMPAPPROVED
        HEMIMPSUCC
        HEMLENGTHPERCCHANGE
        HEMLINKFIELD
        HEMAREAPERCCHANGE
        HEMMAXDIST
        HEMTONHDDATE
        HORIZPOSITIONALACCURACYREPORT
        LAST_SYNC_DATE
        LOGICALCONSISTENCYREPORT
        MEASURE
        METADATADATE
        META_PROCESSID
        METADATASTANDARDNAME
        METADATASTANDARDVERSION
        MULTIROUTE_YN
        NEWHUCODE
        NEWREACHCODE
        NEWREACHDATE
        NEWUPMI
        OFFSET
        OLDHUCODE
        OLDREACHCODE
        OLDREACHDATE
        OLDUPMI
        ORIGINATOR
        POSTALCODE
        PROCESS
        PROCESSDATE
        PROCESSDESCRIPTION
        PERMANENT_IDENTIFIER
        PUBLICATIONDATE
        REACHCODE
        REACHFILEVERSION
        REACHRESOLUTION
        REACHSMDATE
        SOURCE_DATASETID
        SOURCE_DATADESC
        SOURCECITATIONABBREVIATION
        SOURCECONTRIBUTION
        SOURCECURRENTNESSREFERENCE
        SOURCESCALEDENOMINATOR
        SOURCE_FEATUREID
        SOURCE_ORIGINATOR
        STATEORPROVINCE
        SYNCAPPROVED
        SYNCCAC
        SYNCCLASS
        SYNCDISTANCE
        SYNCORIGID
        SYNCPERCCHANGE
        SYNCSCORE1
        SYNCSCORE2
        SYNCSTATUS
        SYNCSUCC
        TITLE
        TMEASURE
        TREACHCODE
        TYPEOFSOURCEMEDIA
        VERTPOSITIONALACCURACYREPORT
        ''' <summary>
        ''' This is the last member, so a field appended after it gets the next value without
        ''' shifting any existing one.
        ''' </summary>
        WBAREA_PERMANENT_IDENTIFIER
        ' End Feature Layer Fields ************************************************
    End Enum
End Namespace
