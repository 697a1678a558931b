-- One hospital and one signed-in user (U001) with rights in module LR.
INSERT INTO hospital VALUES ('H001', 'St. Mary General Hospital', '12 Park Road', '', 'Riverside', 'Kerala', false, 20);
INSERT INTO multi_hospital VALUES ('H001', 'St. Mary Hospitals, Riverside Campus', 'Central Block', NULL, 'Riverside', NULL);
INSERT INTO doctor VALUES ('D001', 'ANITA MENON'), ('D002', 'RAVI KUMAR');
INSERT INTO users VALUES ('U001', 'Lab User', 'H001', 'D001');
INSERT INTO marked_doctor VALUES ('U001', 'D001'), ('U001', 'D002');
INSERT INTO lab_outlet VALUES ('H001', 'LB01', true, 'N', 7);
INSERT INTO lab_bill_counter VALUES ('H001', 'LB01', 'C01');
INSERT INTO module VALUES ('LR', 'Lab Result');
INSERT INTO menu_group VALUES (1, 'Sample'), (2, 'Result'), (3, 'Reports');
INSERT INTO menu (menu_id, menu_name, menu_url, group_id, report_code, module, menu_type, menu_position, wmc_toolbutton, cmenu_uniqueid) VALUES
  (101, 'Sample Receipt / Reject', '../LabResult/SampleReceiptReject.aspx', 1, 0, 'LR', 'E', 'MM', 'Y', NULL),
  (102, 'Sample Collection', '../LabResult/SampleCollection.aspx', 1, 0, 'LR', 'E', 'MM', 'N', NULL),
  (201, 'Result Entry', '../LabResult/ResultEntry.aspx', 2, 0, 'LR', 'E', 'MM', 'Y', NULL),
  (202, 'Result Approval', '../LabResult/ResultApproval.aspx?Mode=A', 2, 0, 'LR', 'E', 'MM', 'N', NULL),
  (301, 'Daily Test Register', '../Reports/ReportViewer.aspx', 3, 15, 'LR', 'E', 'MM', 'N', NULL),
  (302, 'External Lab Portal', '../LabResult/ExtUrl.aspx', 3, 0, 'LR', 'E', 'MM', 'N', NULL),
  (401, 'Worklist', '../LabResult/Worklist.aspx', NULL, 0, 'LR', 'E', 'TM', 'N', NULL),
  (402, 'Pending Sample Collection List For Inpatient Wards', '../LabResult/PendingList.aspx', NULL, 0, 'LR', 'E', 'TM', 'N', NULL),
  (501, 'IP Collection Pending List', NULL, NULL, 0, 'LR', 'S', '', 'N', 'IPCOLLECTION_PENDING_LIST'),
  (502, 'Pending Requisition List', NULL, NULL, 0, 'LR', 'S', '', 'N', 'PENDING_REQUISITION_LIST');
INSERT INTO user_menu SELECT 'H001', 'U001', menu_id FROM menu;
