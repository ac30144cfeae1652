-- Stand-in data: what other modules of the hospital application (registration, admission, masters, user
-- administration) would hold. Loaded by ./start when it creates the database.
INSERT INTO hospital VALUES ('01', 'General Hospital', 2, 'N', 'N', 4, '../img', 200000);
INSERT INTO patient VALUES
 ('0000000101', '01', 'MR', 'Arun Kumar', 'M', 45, 2, 0, '12 Lake Road', 'Kochi', '', '', '9847000101', 'p101.png', NULL, NULL, NULL),
 ('0000000102', '01', 'MS', 'Beena Thomas', 'F', 0, 7, 12, '4 Hill Street', 'Thrissur', 'Kerala', '', '9847000102', 'p102.png', NULL, NULL, NULL),
 ('0000000103', '01', 'MR', 'Chacko Varghese', 'M', 70, 0, 0, '8 Market Lane', '', '', '', '9847000103', NULL, NULL, NULL, NULL),
 ('0000000104', '01', 'MR', 'Dinesh Nair', 'M', 80, 0, 0, 'Old Town', '', '', '', '9847000104', NULL, '2026-01-10', NULL, NULL),
 ('0000000105', '01', 'MS', 'Elsa Joseph', 'F', 33, 0, 0, 'River View', '', '', '', '9847000105', NULL, NULL, 'Y', 'Unpaid dues of earlier bill'),
 ('0000000106', '01', 'MR', 'Faisal Rahman', 'M', 29, 0, 0, 'Beach Road', '', '', '', '9847000106', NULL, NULL, 'N', 'Verify identity before billing');
INSERT INTO ip_admission VALUES ('IP26000001', '0000000103', '01', '2026-12-01 10:00', NULL);
INSERT INTO outlet VALUES ('LAB01', '01', 'LAB'), ('IPW01', '01', 'IP');
INSERT INTO bank VALUES ('BK1', 'State Bank'), ('BK2', 'Federal Bank');
INSERT INTO bank_paytype VALUES ('BP1', 'Cheque (own bank)', 'B'), ('BP2', 'Demand draft', 'D');
INSERT INTO swipe_machine VALUES ('SW1', 'Counter 1 POS', 'BK1'), ('SW2', 'Counter 2 POS', 'BK2');
INSERT INTO discount_authority VALUES ('DA1', 'Medical Superintendent', 'CASH1'), ('DA2', 'Finance Manager', 'CASH1');
INSERT INTO mandatory_field VALUES ('OP ADVANCE', 'OPC_CARDNO'), ('OP ADVANCE', 'OPC_CARDAPPCODE');
INSERT INTO user_menu VALUES ('01', 'CASH1', 'OP', 'ALLOW_BILL_EDIT');
INSERT INTO user_rights VALUES ('01', 'CASH1', 'OP', 'OPADVANCEENTRY', true, true, true), ('01', 'CASH1', 'IP', 'OPADVANCEENTRY', true, true, true);
