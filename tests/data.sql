-- Test data: empties the laundry tables and fills them for the tests in Tests.vb.
TRUNCATE hospital, laundry_item, department, outlet, laundry_stock, issue_receipt_hdr, issue_receipt_dtl,
    vendor, uniform_vendor_hdr, uniform_vendor_dtl, tailor, dress_making_hdr, dress_making_dtl;
INSERT INTO hospital VALUES ('H1', 'City Hospital', '1 Main Road'), ('H2', 'Hill Hospital', '2 Hill Road');
INSERT INTO laundry_item VALUES ('I1', 'Nurse Gown', '1'), ('I2', 'Bed Sheet', '2'), ('I3', 'Doctor Coat', '1');
INSERT INTO department VALUES ('D1', 'Radiology'), ('D2', 'Cardiology');
INSERT INTO outlet VALUES ('N1', 'Ward Alpha', 'N'), ('T1', 'Theatre One', 'T'), ('O1', 'Staff Canteen', 'O');
INSERT INTO laundry_stock VALUES ('M', '', 'I1', 10), ('M', '', 'I2', 25), ('D', 'D1', 'I1', 3), ('D', 'D2', 'I2', 4),
    ('O', 'N1', 'I2', 5), ('O', 'T1', 'I3', 6), ('O', 'O1', 'I2', 7);
INSERT INTO issue_receipt_hdr VALUES ('H1', 1, '2026-12-01', 'N', 'N1', 'I', 'Morning & night round'), ('H2', 2, '2026-12-02', 'D', 'D1', 'R', NULL);
INSERT INTO issue_receipt_dtl VALUES ('H1', 1, 1, 'I2', 5, 'Washed & ironed'), ('H1', 1, 2, 'I1', 2, ''), ('H2', 2, 1, 'I3', 9, 'Torn');
INSERT INTO vendor VALUES ('V1', 'Clean Co'), ('V2', 'Idle Vendor');
INSERT INTO uniform_vendor_hdr VALUES (1, '2026-11-20', 'V1', 'I', NULL), (2, '2026-12-01', 'V1', 'R', NULL),
    (3, '2026-12-02', 'V1', 'I', 'Weekly wash & iron'), (4, '2026-12-03', 'V1', 'R', 'Back early');
INSERT INTO uniform_vendor_dtl VALUES (1, 1, 'I1', 2, 1.50, 0.50), (2, 1, 'I1', 2, 1.50, 0.50), (3, 1, 'I1', 4, 1.50, 0.50),
    (3, 2, 'I2', 3, 2.00, 1.00), (4, 1, 'I1', 1, 1.50, 0.50);
INSERT INTO tailor VALUES ('TL1', 'Stitch Well');
INSERT INTO dress_making_hdr VALUES (1, '2026-12-05', 'TL1', 'Urgent & short');
INSERT INTO dress_making_dtl VALUES (1, 1, 'I1', 2.50, 3, 45.00);
