''' <summary>
''' Values are the decimal code points of the Khmer consonant letters, consecutive from 6016
''' (U+1780), so ChrW of a member yields the letter.
''' </summary>
Public Enum ConsonantSet
    KA = 6016
    KHA = 6017
    KO = 6018
    KHO = 6019
    NGO = 6020
    CA = 6021
    CHA = 6022
    CO = 6023
    CHO = 6024
    NYO = 6025
    DA = 6026
    TTHA = 6027
    [DO] = 6028
    TTHO = 6029
    NNO = 6030
    TA = 6031
    THA = 6032
    [TO] = 6033
    THO = 6034
    NO1 = 6035
    BA = 6036
    PHA = 6037
    PO = 6038
    PHO = 6039
    MO = 6040
    YO = 6041
    RO = 6042
    LO = 6043
    VO = 6044
    SHA = 6045
    SSO = 6046
    SO = 6047
    HO = 6048
    LA = 6049
    QA = 6050
    NO2 = 6051
End Enum
