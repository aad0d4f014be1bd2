-- Sample data: enough to try everything the Dietary Billing screen does.
INSERT INTO patient VALUES ('P0001', 'RAVI KUMAR'), ('P0002', 'ANITA NAIR'), ('P0003', 'JOHN MATHEW');
INSERT INTO admission (ip_no, pt_no, ipd_disdate) VALUES ('IP0001', 'P0001', NULL), ('IP0002', 'P0002', NULL),
    ('IP0003', 'P0003', now() - interval '2 days');
INSERT INTO staffcategory VALUES ('DR', 'DOCTORS'), ('NS', 'NURSING');
INSERT INTO customer VALUES ('C01', 'STAFF WELFARE FUND'), ('C02', 'NURSING COLLEGE');
INSERT INTO staff VALUES ('ST101', '00101', 'ARUN DAS', 'ARD', 'DR', 'C01'), ('ST102', '00102', 'MEERA PILLAI', 'MEP', 'NS', 'C02'),
    ('ST103', '00103', 'SAJAN GEORGE', 'SJG', 'NS', 'C01');
INSERT INTO fooditem VALUES ('F001', 'TEA', 10, 8), ('F002', 'COFFEE', 12, 10), ('F003', 'IDLI (2 NOS)', 20, 18),
    ('F004', 'MEALS', 60, 55), ('F005', 'CHAPPATHI', 8, NULL);
INSERT INTO staffrate VALUES ('F001', 'DR', 7), ('F001', 'NS', 6), ('F002', 'DR', 9), ('F002', 'NS', 8), ('F003', 'DR', 15),
    ('F003', 'NS', 14), ('F004', 'DR', 45), ('F004', 'NS', 40), ('F005', 'DR', 6), ('F005', 'NS', 5);
INSERT INTO users VALUES ('U01', 'ADMIN');
INSERT INTO usermenu VALUES ('H01', 'U01', 'DT', 'S', 'DTRATEEDIT');
INSERT INTO canparam VALUES ('O01', 'N');
INSERT INTO dietmark VALUES ('1', 'P0001', 'IP0001', 'W01', 'B12', 'BF', 'C1', 'N', current_date, 'DT1');
INSERT INTO dietmarkdetl VALUES ('1', 'F001', 1), ('1', 'F003', 2);
