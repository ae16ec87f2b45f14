-- Fees settings (Upload Fees, Download Fees, Upload Fees Summary). Bills are numbered SCHOOLID and
-- a series shared by general and bus fees; online payments split across merchant accounts; the fine
-- of every overdue installment is charged. The two *_FEES_UPLOAD keys are those frmPatch registers.
INSERT INTO Params (ParamKey, ParamValue, Description, ParamType, ModuleName) VALUES
 ('SCHOOLID', 'GMS', 'Bill number prefix', 'U', 'FEES'),
 ('FEESONLINE_SPLIT_PAYMENT', 'TRUE', 'Online payments split by merchant account', 'U', 'FEES'),
 ('CONSIDER_FIRST_INSTALLMENT_FINE_ALONE', 'FALSE', 'Fine on the first overdue installment only', 'U', 'FEES'),
 ('TELVILIO_ONLINE_FEES_UPLOAD', 'FALSE', 'telviLioOnline Fees Summary', 'U', 'FEES'),
 ('TELVILIO_ONLINE_BUSFEES_UPLOAD', 'FALSE', 'Bus Fees Uploded to telviLioConnect ', 'U', 'FEES');
