''' <summary>
''' Results the engine gives for an address change (ChangeDeviceAddress) and a time
''' synchronisation (SetRealTime). SUCCESS and ADDR_UPDATED both mean the relay took the new
''' address; SER1 to SER5 mean the relay refused the serial number given with it.
''' </summary>
Public Enum c32cs_response_codes As Long
    C32CS_RESPONSE_SUCCESS = 0
    C32CS_RESPONSE_ADDR_UPDATED = 1
    C32CS_RESPONSE_SER1_REJECTED = 2
    C32CS_RESPONSE_SER2_REJECTED = 3
    C32CS_RESPONSE_SER3_REJECTED = 4
    C32CS_RESPONSE_SER4_REJECTED = 5
    C32CS_RESPONSE_SER5_REJECTED = 6
    C32CS_RESPONSE_DUPLICATE_ADDR = 7
End Enum
