Option Strict On
'******************************************************************************
'*
'* DESCRIPTION: GSM enumeration types.
'*
'******************************************************************************

Namespace GSMEnum

#Region "Enumeration type definitions ..."

    ''' <summary>
    ''' Every member has an explicit number, so values already stored or exchanged keep their
    ''' meaning if members are reordered. ALL is 6, directly after HOLD.
    ''' </summary>
    Public Enum EMessageLanguageTextType
        ''' <summary> 
        ''' File
        '''  </summary> 
        FILE = 0
        ''' <summary> 
        ''' Message
        '''  </summary> 
        MESSAGE = 1
        ''' <summary> 
        ''' Dialog
        '''  </summary> 
        DIALOG = 2
        ''' <summary> 
        ''' Ready
        '''  </summary> 
        READY = 3
        ''' <summary> 
        ''' Operation
        '''  </summary> 
        OPERATION = 4
        ''' <summary> 
        ''' Hold
        '''  </summary> 
        HOLD = 5
        ''' <summary> 
        ''' All
        '''  </summary> 
        ALL = 6
    End Enum

    ''' <summary>
    ''' The numbers 0 to 3 name the same results as in ESpectrumRequestResult. SPLITVALID at 4 has
    ''' no counterpart there.
    ''' </summary>
    Public Enum EPowerVsTimeRequestResult
        ''' <summary> 
        ''' Live
        '''  </summary> 
        LIVE = 0
        ''' <summary> 
        ''' Valid
        '''  </summary> 
        VALID = 1
        ''' <summary> 
        ''' Physical
        '''  </summary> 
        PHYSICAL = 2
        ''' <summary> 
        ''' Physical valid
        '''  </summary> 
        PHYSICALVALID = 3
        ''' <summary> 
        ''' Split physical valid
        '''  </summary> 
        SPLITVALID = 4
    End Enum

    Public Enum ESpectrumRequestResult
        ''' <summary> 
        ''' Live
        '''  </summary> 
        LIVE = 0
        ''' <summary> 
        ''' Valid
        '''  </summary> 
        VALID = 1
        ''' <summary> 
        ''' Physical
        '''  </summary> 
        PHYSICAL = 2
        ''' <summary> 
        ''' Physical valid
        '''  </summary> 
        PHYSICALVALID = 3
    End Enum

    ''' <summary>
    ''' Members have no explicit numbers, so they count from 0 in declaration order, from
    ''' GSM_EGSM_BS = 0 to RF_HSR = 9. Inserting or moving one renumbers every member after it.
    ''' </summary>
    Public Enum EPredefinedConfigs
        ''' <summary> 
        ''' GSM/EGSM base station
        '''  </summary> 
        GSM_EGSM_BS
        ''' <summary> 
        ''' GSM/EGSM mobile station
        '''  </summary> 
        GSM_EGSM_MS
        ''' <summary> 
        ''' DCS 1800 base station
        '''  </summary> 
        DCS_BS
        ''' <summary> 
        ''' DCS 1800 mobile station
        '''  </summary> 
        DCS_MS
        ''' <summary> 
        ''' PCS 1900 base station
        '''  </summary> 
        PCS_BS
        ''' <summary> 
        ''' PCS 1900 mobile station
        '''  </summary> 
        PCS_MS
        ''' <summary> 
        ''' Normal symbol rate IQ data
        '''  </summary> 
        IQ_NSR
        ''' <summary> 
        ''' Higher symbol rate IQ data
        '''  </summary> 
        IQ_HSR
        ''' <summary> 
        ''' Normal symbol rate RF data
        '''  </summary> 
        RF_NSR
        ''' <summary> 
        ''' Higher symbol rate RF data
        '''  </summary> 
        RF_HSR
    End Enum

#End Region

End Namespace
