''' <summary>
''' Some values repeat VariousSignSet codes (QE and NIKAHIT are both 6086), so comparing code
''' alone matches either set.
''' </summary>
Public Enum IndependentVowelSet

    QE = 6086
    QAAE = 6087
    QI = 6088
    QOO = 6089
    QO = 6090
    QU = 6091
    QEU = 6092
    QO1 = 6093
    QY = 6094
    QEE = 6095
    RY = 6096
    RYY = 6097
    LY = 6098
    LYY = 6099
    QAI = 6100
    QAAI = 6101
    QOOI = 6102
    QE1 = 6103
    QOO1 = 6104
    QOO2 = 6105
    QAU = 6106
    QUV = 6107
    QIH = 6108
    QEAA = 6109
    QOOV = 6110
    QOOM = 6111
    QUK = 6112
    QAAK = 6113
    QEUK = 6114

End Enum
