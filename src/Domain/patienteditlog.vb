Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>One edit of a patient: the values before and after; a property a column of the edit log.</summary>
    <Serializable()>
    Public Class patienteditlog
        ''' <summary>
        ''' Each writable property is a column of patienteditlog under its lower-cased name, e.g.
        ''' PTC_OLDPTNAME as ptc_oldptname, so a rename changes the column written; the ReadOnly
        ''' pateditdetlist is no column.
        ''' </summary>
        Public Property PTC_OLDPTNAME As String
        Public Property PTC_NEWPTNAME As String
        Public Property PTC_OLDSACODE As String
        Public Property PTC_NEWSACODE As String
        Public Property PTC_OLDSEX As String
        Public Property PTC_NEWSEX As String
        ''' <summary>
        ''' Dates left unset are Date.MinValue and are written as NULL, here and in PTD_TRANSDATE.
        ''' </summary>
        Public Property PTD_OLDDOB As Date
        Public Property PTD_NEWDOB As Date
        ''' <summary>
        ''' Ages are text here, unlike PatientDto's Integer ages.
        ''' </summary>
        Public Property PTN_OLDYEARAGE As String
        Public Property PTN_NEWYEARAGE As String
        Public Property PTN_OLDMONTHAGE As String
        Public Property PTN_NEWMONTHAGE As String
        Public Property PTN_OLDDAYAGE As String
        Public Property PTN_NEWDAYAGE As String
        Public Property PTC_OLDLOADD1 As String
        Public Property PTC_OLDLOADD2 As String
        Public Property PTC_OLDLOADD3 As String
        Public Property PTC_NEWLOADD3 As String
        Public Property PTC_OLDLOADD4 As String
        Public Property PTC_OLDPTCODE As String
        Public Property PTC_NEWPTCODE As String
        Public Property PTC_OLDMSCODE As String
        Public Property PTC_OLDSCCODE As String
        Public Property PTC_OLDLANGUAGE As String
        Public Property PTC_NEWLANGUAGE As String
        Public Property PTC_OLDPTTYPE As String
        Public Property PTC_OLDLOPIN As String
        Public Property PTC_OLDLOPHONE As String
        Public Property PTC_OLDBGCODE As String
        Public Property PTD_TRANSDATE As Date
        ''' <summary>
        ''' pt_no and bmc_slno are not properties but UpdateERPatient's leading pairs; a property of
        ''' either name would repeat the column in the INSERT.
        ''' </summary>
        Public Property US_CODE As String
        Public Property PTC_SCREEN As String
        Public Property PTC_MODULE As String
        ''' <summary>The changed fields, a detail row each.</summary>
        Public ReadOnly Property pateditdetlist As New List(Of patienteditdetllog)
    End Class

    ''' <summary>One changed field of a patient edit.</summary>
    <Serializable()>
    Public Class patienteditdetllog
        ''' <summary>
        ''' Lower-cased into patienteditdetllog columns; its edl_id comes from the parent row, not
        ''' from a property.
        ''' </summary>
        Public Property EDC_COLUMN As String
        Public Property EDC_COLUMNDESC As String
        ''' <summary>
        ''' Old and new values are text whatever the field's type; a Nothing value is written as
        ''' NULL.
        ''' </summary>
        Public Property EDC_VALUEOLD As String
        Public Property EDC_VALUENEW As String
    End Class

End Namespace
