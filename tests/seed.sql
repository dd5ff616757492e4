INSERT INTO Hospital VALUES ('H1', 0);
INSERT INTO MultiHospital VALUES ('H1', 'City Hospital', 'Y'), ('H2', 'Lake Hospital', 'Y'), ('H3', 'Old Hospital', 'N');
INSERT INTO Patient VALUES ('P1', 'Asha Nair'), ('P2', 'Ravi Nair'), ('P3', 'Mini Nair'), ('P4', 'John Paul');
INSERT INTO PortalPatient VALUES ('U1', 'P1', 1), ('U1', 'P2', 1), ('U1', 'P3', 0), ('U2', 'P4', 0);
INSERT INTO OnlinePayment VALUES
    ('T1', 'U1', 'H1', 'P1', 'IP1', 'GeneralBill', 'B101', datetime('now'), 1500.5, 'S', 'TXN1', 'R1'),
    ('T2', 'U1', 'H1', 'P2', '', 'PharmacyBill', 'B102', datetime('now', '-3 days'), 250, 'F', 'TXN2', ''),
    ('T3', 'U1', 'H1', 'P3', '', 'Advance', 'B103', datetime('now', '-5 days'), 100, 'S', 'TXN3', 'R3'),
    ('T4', 'U1', 'H2', 'P1', '', 'DischargeBill', 'B104', datetime('now', '-2 days'), 900, 'S', 'TXN4', 'R4'),
    ('T5', 'U1', 'H1', 'P1', '', 'GeneralBill', 'B105', datetime('now', '-400 days'), 50, 'S', 'TXN5', 'R5'),
    ('T6', 'U2', 'H1', 'P4', '', 'Advance', 'B106', datetime('now', '-1 day'), 75, 'S', 'TXN6', 'R6');
