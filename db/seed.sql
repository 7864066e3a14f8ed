-- Seed data; dates are relative to the day it is loaded, so the bill list is never empty.
INSERT INTO hospital VALUES ('H01', 'City Hospital', 'N');
INSERT INTO lab_outlet VALUES ('LB1', 'H01', 'Main Lab'), ('LB2', 'H01', 'Micro Lab');
INSERT INTO lab_parameter VALUES ('H01', 'LB1', '', 'Y', 'N', 'N', 'T', 'N', 3);
INSERT INTO lab_setting VALUES ('SAMPLE_COLLECT_NEEDS_CONSOLIDATED_BILL', 'N');
INSERT INTO app_user VALUES ('U001', 'H01', 'labuser', encode(sha256(convert_to('lab123', 'UTF8')), 'hex')),
                            ('U002', 'H01', 'opuser', encode(sha256(convert_to('op123', 'UTF8')), 'hex'));
INSERT INTO user_right SELECT 'H01', 'U001', 'LR', 'S', r
    FROM unnest(ARRAY['IP_SAMPLE_COLLECTION', 'OP_SAMPLE_COLLECTION', 'SAMPLEACCEPTFROM_SAMPCOLL', 'SHOW_OUTSIDE_SAMPLECOLLECT']) r;
INSERT INTO user_right VALUES ('H01', 'U002', 'LR', 'S', 'OP_SAMPLE_COLLECTION');
INSERT INTO doctor VALUES ('D01', 'Dr. Asha Menon'), ('D02', 'Dr. Ravi Kumar');
INSERT INTO patient VALUES
    ('PT000101', 'Mr', 'Arun Nair', 'M', '1961-04-12', 'VV', 'S1001', '9000000101', 'D01', 0, 0),
    ('PT000102', 'Mrs', 'Beena Thomas', 'F', '1975-09-30', 'VI', 'S1002', '9000000102', 'D02', 0, 0),
    ('PT000103', 'Mr', 'Charles Joseph', 'M', '1988-01-05', 'NR', 'S1003', '9000000103', 'D01', 0, 0),
    ('PT000104', 'Ms', 'Divya Pillai', 'F', '1992-07-21', 'NR', NULL, '9000000104', 'D02', 1, 0),
    ('PT000105', 'Mr', 'Eldho Varghese', 'M', '1969-11-02', 'NR', 'S1005', '9000000105', 'D01', 0, 1),
    ('PT000106', 'Baby', 'Fathima', 'F', current_date - interval '3 months 12 days', 'NR', NULL, '9000000106', 'D02', 0, 0),
    ('PT000107', 'Mr', 'George Mathew', 'M', '1955-02-14', 'NR', NULL, '9000000107', 'D01', 0, 0);
INSERT INTO nursing_station VALUES ('NS1', 'H01', 'WARD A'), ('NS2', 'H01', 'WARD B');
INSERT INTO procedure_group VALUES ('PG1', 'BIOCHEMISTRY', 'BIO', 'B', 2), ('PG2', 'HAEMATOLOGY', 'HEM', 'H', 1), ('PG3', 'MICROBIOLOGY', 'MIC', 'M', 1);
INSERT INTO user_procedure_group VALUES ('U001', 'PG1'), ('U001', 'PG2'), ('U001', 'PG3'), ('U002', 'PG1'), ('U002', 'PG2'), ('U002', 'PG3');
INSERT INTO sample_type VALUES ('SM1', 'SERUM', 'S'), ('SM2', 'WHOLE BLOOD', 'W'), ('SM3', 'URINE', 'U'), ('SM4', 'SWAB', 'X');
INSERT INTO container VALUES ('C1', 'RED TOP'), ('C2', 'LAVENDER TOP'), ('C3', 'URINE CUP'), ('C4', 'SWAB TUBE');
INSERT INTO procedure VALUES
    ('LFT', 'LIVER FUNCTION TEST', 'LFT', 'PG1', 'SM1', 'C1', NULL, 'N', 4, 'H', 'LB1'),
    ('SGOT', 'SGOT', 'AST', 'PG1', 'SM1', 'C1', NULL, 'N', 4, 'H', 'LB1'),
    ('SGPT', 'SGPT', 'ALT', 'PG1', 'SM1', 'C1', NULL, 'N', 4, 'H', 'LB1'),
    ('FBS', 'FASTING BLOOD SUGAR', 'FBS', 'PG1', 'SM1', 'C1', 'F', 'N', 2, 'H', 'LB1'),
    ('PPBS', 'POST PRANDIAL BLOOD SUGAR', 'PPBS', 'PG1', 'SM1', 'C1', 'P', 'Y', 2, 'H', 'LB1'),
    ('PKG', 'HEALTH PACKAGE', 'PKG', 'PG1', 'SM1', 'C1', NULL, 'N', 1, 'D', 'LB1'),
    ('CBC', 'COMPLETE BLOOD COUNT', 'CBC', 'PG2', 'SM2', 'C2', NULL, 'N', 90, 'M', 'LB1'),
    ('HB', 'HAEMOGLOBIN', 'HB', 'PG2', 'SM2', 'C2', NULL, 'N', 90, 'M', 'LB1'),
    ('WBC', 'WBC COUNT', 'WBC', 'PG2', 'SM2', 'C2', NULL, 'N', 90, 'M', 'LB1'),
    ('URE', 'URINE ROUTINE', 'URE', 'PG1', 'SM3', 'C3', 'R', 'N', 3, 'H', 'LB1'),
    ('CUL', 'WOUND CULTURE', 'CUL', 'PG3', 'SM4', 'C4', NULL, 'N', 2, 'D', NULL);
INSERT INTO work_group VALUES ('WG1', 'H01', 'LB1', 'BIOCHEMISTRY BENCH', 'BC', 100), ('WG2', 'H01', 'LB1', 'HAEMATOLOGY BENCH', 'HM', 200);
INSERT INTO work_group_test VALUES ('WG1', 'SGOT'), ('WG1', 'SGPT'), ('WG1', 'FBS'), ('WG1', 'PPBS'), ('WG1', 'URE'), ('WG2', 'HB'), ('WG2', 'WBC');
-- Bills 1-7 fall in the default range (today and the three days before); bill 8 is older.
INSERT INTO bill (bmc_slno, bm_no, ho_code, bmd_date, bmc_ipop, bmc_cacr, bmc_er, pt_no, bmc_ptcode, ns_code, do_code, bmc_remark) VALUES
    (1, '000101', 'H01', now() - interval '1 hour', 'O', 'C', 'N', 'PT000101', 'GEN', NULL, 'D01', NULL),
    (2, '000102', 'H01', now() - interval '2 hours', 'I', 'I', 'N', 'PT000102', 'GEN', 'NS1', 'D02', 'Collect before breakfast'),
    (3, '000103', 'H01', now() - interval '1 day', 'O', 'C', 'N', 'PT000103', 'STAFF', NULL, 'D01', NULL),
    (4, '000104', 'H01', now() - interval '3 hours', 'I', 'I', 'Y', 'PT000104', 'GEN', 'NS2', 'D02', NULL),
    (5, '000105', 'H01', now() - interval '1 day 2 hours', 'O', 'O', 'N', 'PT000105', 'CORP', NULL, 'D01', NULL),
    (6, '000106', 'H01', now() - interval '4 hours', 'O', 'C', 'N', 'PT000106', 'GEN', NULL, 'D02', NULL),
    (7, '000107', 'H01', now() - interval '2 days', 'O', 'O', 'N', 'PT000107', 'CORP', NULL, 'D01', NULL),
    (8, '000100', 'H01', now() - interval '6 days', 'O', 'C', 'N', 'PT000103', 'GEN', NULL, 'D01', NULL);
SELECT setval('bill_bmc_slno_seq', 8);
INSERT INTO bill_test (bmc_slno, bmc_cnt, pd_code, tsc_main_pdcodesub, tsc_pdcodesub, tsc_urgent) VALUES
    (1, 1, 'LFT', 'LFT', 'SGOT', NULL), (1, 2, 'LFT', 'LFT', 'SGPT', NULL), (1, 3, 'FBS', 'FBS', 'FBS', NULL),
    (2, 1, 'CBC', 'CBC', 'HB', 'H'), (2, 2, 'CBC', 'CBC', 'WBC', NULL),
    (3, 1, 'FBS', 'FBS', 'FBS', NULL), (3, 2, 'PPBS', 'PPBS', 'PPBS', NULL), (3, 3, 'URE', 'URE', 'URE', NULL),
    (4, 1, 'PKG', 'LFT', 'SGOT', NULL), (4, 2, 'PKG', 'LFT', 'SGPT', NULL), (4, 3, 'PKG', 'PKG', 'FBS', NULL),
    (5, 1, 'CBC', 'CBC', 'HB', NULL), (5, 2, 'CBC', 'CBC', 'WBC', NULL), (5, 3, 'CBC', 'CBC', 'HB', NULL), (5, 4, 'CBC', 'CBC', 'WBC', NULL),
    (6, 1, 'CUL', 'CUL', 'CUL', NULL),
    (7, 1, 'LFT', 'LFT', 'SGOT', NULL),
    (8, 1, 'FBS', 'FBS', 'FBS', NULL);
INSERT INTO consolidated_bill VALUES ('OPC0007', 7);
INSERT INTO allergy VALUES ('PT000103', 'D', 'PENICILLIN');
INSERT INTO visit VALUES ('V0001', 'PT000103', now() - interval '1 day'), ('V0002', 'PT000101', now() - interval '1 hour');
