Imports c32cs

''' <summary>
''' Implementation of Settings Transfer (Upload) for c32cs.net
''' </summary>
''' <remarks>
''' Created date : 16-11-2013
''' </remarks>
Public Class c32cs_Settings_transfer_upload
	Inherits c32cs_settings_transfer
	Implements Ic32cs_Request

#Region "Private Properties"
	''' <summary>
	''' Returned by Name only; the transfer itself never reads it.
	''' </summary>
	Private mName As String

	Private mAddress As Byte

	Private mFile As String

	Private mSet_BF03 As Boolean

	Private mComplete As Boolean

	Private mSuccess As Boolean

	''' <summary>
	''' Parallel lists: Execute adds one entry to each of the ten lists for every stored cell, so
	''' index i in every list describes the same cell. Nothing clears them, so a second Execute on
	''' the same object appends after the first run's cells.
	''' </summary>
	Private mCell_data As Setting_file_data

#End Region

#Region "Constructor"
	''' <summary>
	''' Public class constructor.
	''' </summary>
	''' <param name="Name">Human readable name for the request (optional)</param>
	''' <param name="Relay_address">Courier Address of the relay to be targeted </param>
	''' <param name="File">Setting file to save the relay settings to </param>
	''' <param name="BF03_Transfer">Enable BF03 capability during settings upload </param>
	''' <remarks></remarks>
	Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal File As String, ByVal BF03_Transfer As Boolean, _
				   ByVal Error_mode As Settings_transfer_mode)

		mName = Name
		mAddress = Relay_address
		mFile = File
		mSet_BF03 = BF03_Transfer

		' mTransfer_err_mode belongs to the base class; this class only stores it.
		mTransfer_err_mode = Error_mode

		' Every list must exist before Execute, which only ever calls Add on them.
		mCell_data.Cell_refs = New ArrayList
		mCell_data.Cell_text = New ArrayList
		mCell_data.Cell_vals = New ArrayList
		mCell_data.Cell_def_val = New ArrayList
		mCell_data.Cell_type = New ArrayList
		mCell_data.Cell_min = New ArrayList
		mCell_data.Cell_max = New ArrayList
		mCell_data.Cell_step = New ArrayList
		mCell_data.Cell_mult = New ArrayList
		mCell_data.Cell_strings = New ArrayList

		mComplete = False
		mSuccess = False

	End Sub
#End Region

#Region "Public Interface"
	''' <summary>
	''' Request human readable name 
	''' </summary>
	''' <value>Human readable name for the Courier request</value>
	''' <remarks></remarks>
	Public ReadOnly Property Name() As String Implements Ic32cs_Request.Name
		Get
			Return mName
		End Get
	End Property

	''' <summary>
	''' Request target address
	''' </summary>
	''' <value>Address of the relay being targeted for this settings upload</value>
	''' <remarks></remarks>
	Public ReadOnly Property Relay_address() As Byte
		Get
			Return mAddress
		End Get
	End Property

	''' <summary>
	''' Setting file to save the relay settings to
	''' </summary>
	''' <value>Full path and name of the setting file (string) </value>
	''' <remarks></remarks>
	Public Property Setting_file() As String
		Get
			Return mFile
		End Get
		Set(ByVal value As String)
			mFile = value
		End Set
	End Property

	''' <summary>
	''' Command column being used for this transfer
	''' </summary>
	''' <value>Status of the BF03 column use for this transfer (boolean) </value>
	''' <remarks></remarks>
	Public Property BF03_transfer() As Boolean
		Get
			Return mSet_BF03
		End Get
		Set(ByVal value As Boolean)
			mSet_BF03 = value
		End Set
	End Property

	''' <summary>
	''' Request completed flag
	''' </summary>
	''' <value>Returns TRUE if the request has been completed</value>
	''' <remarks></remarks>
	Public ReadOnly Property Request_complete() As Boolean
		Get
			Return mComplete
		End Get
	End Property

	''' <summary>
	''' Request successful flag
	''' </summary>
	''' <value>Returns TRUE is the Request is successful</value>
	''' <remarks></remarks>
	Public ReadOnly Property Request_Successful() As Boolean
		Get
			Return mSuccess
		End Get
	End Property

	''' <summary>
	''' Execute the settings transfer
	''' </summary>
	''' <param name="pEngine">COM32SC engine that will be used to execute the command</param>
	''' <remarks></remarks>
	Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements Ic32cs_Request.Execute

		'----------------------------------------------------------------------
		' This function is the one that carries out the settings transfer.
		' It first gets the column headings for the relay (i.e., the menu 
		' columns containing the settings). For each row in the column, it
		' reads the cell values (limits and strings also, if available),
		' and then saves them to the setting file. It monitors the response
		' and creates a response object describing the success or failure
		' of the transfer.
		'----------------------------------------------------------------------

		Dim Response_data As New c32cs_data
		Dim model As String

		Dim Column_headings_request As c32cs_Get_column_headings
		Dim Upload_heading_index As Integer

		Dim Cell_data_request As c32cs_Get_column_cells

		Dim Heading_data As cdStdValue
		Dim Heading_name As String

		Dim Cell_index As Integer
		Dim cell_limits, Cell_strings As ArrayList
		Dim Cell_reference As Integer

		Dim Waiting_text As String

		Dim Bf03_cancelled As Boolean

		model = ""
		Response_data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK

		'--------------------------------------------------------------------------------------
		' Read the relay model number from the relay.
		'--------------------------------------------------------------------------------------
		Dim MODEL_HW_VER() As Byte
		Dim model_number_coded As cdStdValue
		ReDim MODEL_HW_VER(-1)

		' Each later step runs only while mSuccess is still True, so the first failure skips
		' everything up to the BF03 cancel and the response. If this read fails, model stays
		' empty, but the save that would use it is then never reached.
		mSuccess = Read_cell_value(pEngine, mAddress, 6, MODEL_HW_VER)

		If mSuccess Then
			model_number_coded = New cdStdValue

			model = model_number_coded.Decode_value(MODEL_HW_VER)
		End If

		'-------------------------------------------------------------------------------------
		' Prepare the relay ready for transfer
		'-------------------------------------------------------------------------------------
		If mSuccess Then
			' Initialisation is only attempted once the model read has worked.
			mSuccess = settings_initialise(pEngine, mAddress)
		End If

		'-------------------------------------------------------------------------------------
		' Set up the bf03 column if required
		'-------------------------------------------------------------------------------------
		If mSuccess Then
			If mSet_BF03 Then
				' BF03 is switched on only when requested. If this fails, no columns are read, but
				' the cancel below is still sent because it tests mSet_BF03, not success.
				mSuccess = settings_Configure_bf03(True)
			End If
		End If

		'-------------------------------------------------------------------------------
		' Now set up the request for the command column headings
		'-------------------------------------------------------------------------------
		Column_headings_request = New c32cs_Get_column_headings("Get headings", mAddress)

		'-------------------------------------------------------------------------------
		' Run the request for the column headings
		'-------------------------------------------------------------------------------
		If mSuccess Then

			' The result is read straight after Execute returns; Column_cell_refs gives one entry
			' per settings column and drives the outer loop.
			Column_headings_request.Execute(pEngine)
			mSuccess = Column_headings_request.Request_Successful

		End If

		'-------------------------------------------------------------------------------
		' Upload each of the settings columns
		'-------------------------------------------------------------------------------
		If mSuccess Then

			' Columns are stored, and later saved, in the order the headings request returned
			' them.
			For Upload_heading_index = 0 To Column_headings_request.Column_cell_refs.Length - 1

				'-------------------------------------------------------------------------
				' Set up the column cells request for this column
				'-------------------------------------------------------------------------
				Cell_data_request = New c32cs_Get_column_cells("Get Cells", _
															   mAddress, _
															   Column_headings_request.Column_cell_refs(Upload_heading_index))

				Cell_data_request.Execute(pEngine)
				' A failed column read stores none of its cells and ends the upload at the Exit
				' For below.
				mSuccess = Cell_data_request.Request_Successful

				'------------------------------------------------------------------------
				' If the cell data can be read...
				'------------------------------------------------------------------------
				If mSuccess Then

					'------------------------------------------------------------------------------
					' Get the column heading cells data
					'------------------------------------------------------------------------------
					Heading_data = New cdStdValue

					'-----------------------------------------------------------------------------
					' Process each of the cells in the column
					'-----------------------------------------------------------------------------
					For Cell_index = 0 To Cell_data_request.Cell_refs.Length - 1

						' New lists for each cell, so limits or strings never carry over from the
						' previous cell, and each stored strings list belongs to one cell only.
						cell_limits = New ArrayList
						Cell_strings = New ArrayList

						'---------------------------------------------------------------------
						' Set the cell reference for this cell
						'--------------------------------------------------------------------
						Cell_reference = (CInt(CShort(Cell_data_request.Cell_refs(Cell_index) >> 8) And &HFF) << 8) + (Cell_data_request.Cell_refs(Cell_index) And &HFF)

						'---------------------------------------------------------------------
						' Get the cell heading text
						'---------------------------------------------------------------------
						Heading_name = Heading_data.Decode_value(Cell_data_request.Cell_text(Cell_index))

						'----------------------------------------------------------------------
						' Set up the waiting text
						'----------------------------------------------------------------------
						Waiting_text = "Uploading [" & Hex(Cell_reference >> 8).PadLeft(2, "0"c) & " " & Hex(Cell_reference And &HFF).PadLeft(2, "0"c) & "] -" _
									 & Heading_name.Substring(0, 16) & "..."

						' The text changes per cell, but the progress call below passes the column
						' index, so progress advances once per column, not per cell.
						Set_progress_text(Waiting_text)

						'----------------------------------------------------------------------
						' Set the progress for the default values
						'----------------------------------------------------------------------
						settings_handler_Progress(Upload_heading_index, Column_headings_request.Column_cell_refs.Length - 1)

						'---------------------------------------------------------------------
						' Read the cell limits for this cell from before
						'--------------------------------------------------------------------
						mSuccess = Read_cell_limits(pEngine, _
													mAddress, _
													Cell_reference, _
													cell_limits)

						'----------------------------------------------------------------------------
						' if there are no limits, this may not necessarily be an error, so check the 
						' error code returned by the relay. If the field was password protected or
						' unchanged by kit, we get a read-protection error.
						'----------------------------------------------------------------------------
						If mSuccess = False Then
							' These three statuses count as a readable cell without limits, not as
							' a failure; any other status fails the cell.
							If mLast_Status = C32CS_NO_SETTING Or mLast_Status = C32CS_NO_DATA Or mLast_Status = C32CS_LOCAL_OPERATOR Then
								mSuccess = True
							End If
						End If

						'------------------------------------------------------------------
						' Read this cell's strings
						'------------------------------------------------------------------
						If mSuccess Then
							' Strings are only requested once the limits step has passed or been
							' excused.
							mSuccess = Read_cell_strings(pEngine, _
														 mAddress, _
														 Cell_reference, _
														 Cell_strings)
						End If

						'-----------------------------------------------------------------
						' If there are currently no limits or strings for the cell, then
						' it is feasible that there might not be any. Therefore, don't 
						' throw an error or return with failure in this case. Pressing
						' on regardless.
						'------------------------------------------------------------------
						If mSuccess = False Then
							' A second set of excused statuses. The &H10 case is excused only for
							' cell BF04 and fails on any other cell. When the strings read was
							' skipped, these checks see the status left by the limits read, so a
							' limits failure with &HE is excused here as well.
							If (mLast_Status = &HE& _
							  Or (mLast_Status = &H10 And Cell_reference = &HBF04) _
							  ) Then
								mSuccess = True
							End If
						End If

						' The failing cell is not stored, so the parallel lists never receive a
						' partial entry. mLast_Status keeps the failing status for the response.
						If mSuccess = False Then Exit For

						'-----------------------------------------------------------------------------------------------------------
						' Save the information for the setting, limits and strings (if they exist)
						' The size of the setting file arraylist is expanded by the new column each time it
						' is accessed - it controls the size of the list
						'-----------------------------------------------------------------------------------------------------------
						mCell_data.Cell_refs.Add(Cell_reference)
						mCell_data.Cell_text.Add(Cell_data_request.Cell_text(Cell_index))
						mCell_data.Cell_vals.Add(Cell_data_request.Cell_data(Cell_index))

						'----------------------------------------------------------------------------------------
						' strings and limits may not always be there (although strings can be blank, limits can't
						' and may contain nulls). The column values can even have their own string list in when
						' loaded, so it's important to check limits are present before attempting to add them.
						'----------------------------------------------------------------------------------------
						If cell_limits.Count > 4 Then

							' Limits are positional: default, minimum, maximum, step, multiplier.
							' At least five entries are needed; extra entries are ignored, and
							' with fewer, all five lists get Nothing.
							mCell_data.Cell_def_val.Add(cell_limits(0))
							mCell_data.Cell_min.Add(cell_limits(1))
							mCell_data.Cell_max.Add(cell_limits(2))
							mCell_data.Cell_step.Add(cell_limits(3))
							mCell_data.Cell_mult.Add(cell_limits(4))

							' Type 1 marks a cell stored with limits and type 2 one without; every
							' stored cell gets exactly one type entry.
							mCell_data.Cell_type.Add(CELL_TYPE_SETTING)
						Else
							mCell_data.Cell_def_val.Add(Nothing)
							mCell_data.Cell_min.Add(Nothing)
							mCell_data.Cell_max.Add(Nothing)
							mCell_data.Cell_step.Add(Nothing)
							mCell_data.Cell_mult.Add(Nothing)

							mCell_data.Cell_type.Add(CELL_TYPE_DATA)
						End If

						If Cell_strings.Count > 0 Then
							' The per-cell list itself is stored. An empty list is stored as
							' Nothing, not as an empty list.
							mCell_data.Cell_strings.Add(Cell_strings)
						Else
							mCell_data.Cell_strings.Add(Nothing)
						End If


					Next 'end of for Cell_index
				End If

				' Stops the column loop once the inner loop has ended on a failure.
				If mSuccess = False Then Exit For

			Next 'end of Upload_heading_index loop

		End If

		'------------------------------------------------------------------------
		' Keep the relay status of the failed read
		'------------------------------------------------------------------------
		If mSuccess = False Then
			' Keeps the failing relay status. The failure branch below only substitutes
			' mSettings_last_c32_code when this is still zero.
			Response_data.c32cs_response_code = mLast_Status
		End If

		'------------------------------------------------------------------------
		' It's important that bf03 mode is cancelled before saving the file, as
		' the save routine toggles the password copy control, and offsets the
		' indexes to the cell references and values.
		'-------------------------------------------------------------------------
		If mSet_BF03 Then
			If mSuccess = True Then
				' After a good upload, a failed cancel also blocks the save.
				mSuccess = settings_Configure_bf03(False)
			Else
				' After a failed upload the cancel is still sent, but its result goes to
				' Bf03_cancelled, so mSuccess stays False.
				Bf03_cancelled = settings_Configure_bf03(False)
			End If
		End If

		'-----------------------------------------------------------------------------
		' Save the settings data to file
		'-----------------------------------------------------------------------------
		If mSuccess Then

			' Reached only when every read and the BF03 cancel succeeded; a failed save reports
			' the whole upload as failed.
			mSuccess = settings_save_to_file(mFile, model, mCell_data)

		End If

		'------------------------------------------------------------------------------
		' Create the response object as success or failure
		'-----------------------------------------------------------------------------
		If mSuccess Then
			Response_data.c32cs_response_code = mSettings_last_c32_code
			Response_data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
			Response_data.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
			Response_data.Data = My.Resources.C32CS_ENG_SETTINGS_UPLOAD_OK
		Else
			' Zero here means mLast_Status held no code, so the engine's last code is reported
			' instead.
			If Response_data.c32cs_response_code = 0 Then
				Response_data.c32cs_response_code = mSettings_last_c32_code
			End If
			Response_data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_SETTINGS_TRANSFER_WARNINGS
			Response_data.Error_description = My.Resources.C32CS_ENG_SETTINGS_WARNINGS
			Response_data.Data = My.Resources.C32CS_ENG_SETTINGS_UPLOAD_FAILED
		End If

		' Progress text is cleared before handlers run.
		Set_progress_text(String.Empty)

		'-------------------------------------------------------------------------------
		' Finish off and notify of command completion
		'-------------------------------------------------------------------------------
		mComplete = True

		' mComplete is already set, so handlers see the request as complete. Response is raised
		' once per Execute on every path that does not throw.
		RaiseEvent Response(Me, Response_data, mSuccess)

	End Sub

	''' <summary>
	''' Abort an in-progrss Settings Transfer request
	''' </summary>
	''' <param name="pEngine">COM32SC engine being used to execute the command</param>
	''' <remarks></remarks>
	Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements Ic32cs_Request.Abort


	End Sub

	''' <summary>
	''' Generic response event handler
	''' </summary>
	''' <remarks>Raised with the request object, the response details in a c32cs_data object and the success/failure of the request</remarks>
	Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
#End Region


End Class
