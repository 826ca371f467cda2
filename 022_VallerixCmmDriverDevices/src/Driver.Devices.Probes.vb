' Lists the probe change modes; the codes jump from 1 to 7, so they are not consecutive.
Imports System.Math

Public Enum ProbeChangeModes
    DISABLED = 0
    ALTERNATED_THROUGH_COMMAND = 1
    ALTERNATED_AUTO_DETECTION = 7
    FULL_AUTO_DETECTION_RID = 8
End Enum
