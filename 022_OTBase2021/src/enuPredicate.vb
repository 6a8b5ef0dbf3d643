Imports System.Runtime.InteropServices

''' <summary>
''' An unset predicate is enuPredicateNil (0).
''' </summary>
<GuidAttribute("DCFB2AFF-3952-4F48-9DFC-680AF01F3743")>
Public Enum enuPredicate
    enuPredicateNil 'purely for empty comparisons
    enuPredicateAnd 'Or operations in between predicate sets are not supported by the real sig gen server
    enuPredicateOr
End Enum
