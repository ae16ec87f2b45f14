-- Fees of 2024-2025 (Upload Fees, Download Fees, Upload Fees Summary). Nothing is on the portal yet.
-- Fee heads in group 1 (one bill) and group 2 (Sports, its own SP series); three terms, by course
-- for admission type 1 (no student has another type).
INSERT INTO unGroupMaster VALUES (1, 'N', NULL, NULL), (2, 'S', 'SP', 101);
INSERT INTO unFeesMaster VALUES (1, 'Tuition Fee', 1, 1), (2, 'Computer Fee', 1, 2), (3, 'Sports Fee', 2, 3);
INSERT INTO unInstallmentMaster VALUES
 (1, 'Term 1', 1, '2024-06-15 00:00:00', '2024-06-01 00:00:00', NULL),
 (2, 'Term 2', 2, '2024-10-15 00:00:00', '2024-10-01 00:00:00', NULL),
 (3, 'Term 3', 3, '2025-01-15 00:00:00', '2025-01-01 00:00:00', NULL);
INSERT INTO unFeesSchedule VALUES
 (1, 1, 1, 1, 5000, NULL), (1, 1, 2, 1, 1000, NULL), (1, 1, 1, 2, 5000, NULL), (1, 1, 2, 2, 1000, NULL), (1, 1, 1, 3, 4000, NULL),
 (2, 1, 1, 1, 6000, NULL), (2, 1, 2, 1, 1000, NULL), (2, 1, 1, 2, 6000, NULL),
 (3, 1, 1, 1, 8000, NULL), (3, 1, 3, 1, 500, NULL), (3, 1, 1, 2, 8000, NULL);
-- 1004 has a sports meet fee of his own; 1002 a sibling concession; 1005 pays no fees.
INSERT INTO unStudentFeesSchedule VALUES (1004, 3, 2, 300, 'Sports meet');
INSERT INTO unStudentFeesAddOrLess VALUES (1002, 1, 1, -1000, 'Y', 'Sibling concession');
INSERT INTO unStudentsAvoided VALUES (1005);
-- Fines by course and installment, from a date: the latest date reached applies.
INSERT INTO unFineSetting VALUES (1, 1, 1), (2, 1, 2), (3, 3, 1);
INSERT INTO unFineSettingDet VALUES (1, '2024-06-16 00:00:00', 50), (1, '2024-07-16 00:00:00', 100),
 (2, '2024-10-16 00:00:00', 60), (3, '2024-06-16 00:00:00', 75);
-- Paid at the counter (ByCheque C): 1001 all of Term 1, 1003 part of its tuition; 1004's bill was
-- cancelled. GMS2 was first issued to 1002 and deleted.
INSERT INTO unFeesCollection (BillNoId, BillNo, BillNoCode, BillNoSeries, ColDate, AdmissionNo, Fine, Discount, AmtPaid, Balance,
  UserId, Advance, BouncedCheque, ByCheque, Cancelled) VALUES
 (1, 'GMS1', 1, 1, '2024-06-10 00:00:00', 1001, 0, 0, 6000, 0, 1, 'N', 'N', 'C', NULL),
 (2, 'GMS2', 2, 2, '2024-06-12 00:00:00', 1003, 0, 0, 3000, 0, 1, 'N', 'N', 'C', NULL),
 (3, 'GMS3', 3, 3, '2024-06-14 00:00:00', 1004, 0, 0, 8000, 0, 1, 'N', 'N', 'C', 'Y');
INSERT INTO unFeesCollectionDet (BillNoId, InstallmentId, FeesId, Amount) VALUES (1, 1, 1, 5000), (1, 1, 2, 1000), (2, 1, 1, 3000),
 (3, 1, 1, 8000);
INSERT INTO unFeesBillNo VALUES ('GMS1'), ('GMS2'), ('GMS3'), ('GMS4'), ('GMS5');
INSERT INTO unFeesCollectionDelete VALUES ('GMS2', 1002);
-- Merchant accounts of the online payments: fees, sports, bus, and fines of both.
INSERT INTO unAccountMerchant VALUES (1, 'GMSFEES', 'SBIN0001234', '30001112223'), (2, 'GMSBUS', 'SBIN0001234', '30001112224'),
 (3, 'GMSFINE', 'FDRL0005678', '11220033'), (4, 'GMSSPORTS', 'FDRL0005678', '11220044');
INSERT INTO unAccountMerchantFees VALUES (1, 1, NULL, 'N', 'N', 'N'), (2, 3, NULL, 'Y', 'N', 'Y'), (3, 2, NULL, 'N', 'Y', 'N'),
 (4, 4, NULL, 'N', 'N', 'N');
INSERT INTO unAccountMerchantFeesDet VALUES (1, 1), (1, 2), (4, 3);

-- Bus: one bus, two stops, three months; stop fare by the month for students (passenger type 1).
INSERT INTO unBusMaster VALUES (1, 'Bus 1 Kakkanad');
INSERT INTO unStopMaster VALUES (1, 'Kakkanad Jn'), (2, 'Edappally Church');
INSERT INTO unBusStop VALUES (1, 1, 1, 800), (2, 1, 2, 600);
INSERT INTO unBusMonths VALUES (1, 'June', 1, '2024-06-10 00:00:00', '2024-06-01 00:00:00', NULL),
 (2, 'July', 2, '2024-07-10 00:00:00', '2024-07-01 00:00:00', NULL),
 (3, 'August', 3, '2024-08-10 00:00:00', '2024-08-01 00:00:00', NULL);
INSERT INTO unBusSchedule VALUES (1, 1, 1, 800), (1, 2, 1, 800), (1, 3, 1, 800), (2, 1, 1, 600), (2, 2, 1, 600), (2, 3, 1, 600);
INSERT INTO unStudentBusStop VALUES (1001, 1), (1003, 2), (1004, 1);
INSERT INTO unStudentBusFeesLess VALUES (1004, 3, -100);
INSERT INTO unBusFineSetting VALUES (1, 1, 2);
INSERT INTO unBusFineSettingDet VALUES (1, '2024-07-11 00:00:00', 25);
-- June paid at the counter by 1001 and 1003 (bills in the shared series).
INSERT INTO unBusFeesCollection (BillNoId, BillNo, BillNoSeries, ColDate, AdmissionNo, BusStopId, Fine, Discount, AmtPaid, Balance,
  UserId, Remarks, Advance, BouncedCheque, ByCheque, Cancelled) VALUES
 (1, 'GMS4', 4, '2024-06-05 00:00:00', 1001, 1, 0, 0, 800, 0, 1, '', 'N', 'N', 'C', NULL),
 (2, 'GMS5', 5, '2024-06-08 00:00:00', 1003, 2, 0, 0, 600, 0, 1, '', 'N', 'N', 'C', NULL);
INSERT INTO unBusFeesCollectionDet VALUES (1, 1, 800), (2, 1, 600);
