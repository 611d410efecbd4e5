-- The medicine request screen's database, with sample data. The start command makes dialysis.db from it.
CREATE TABLE hospitals (ho_code TEXT PRIMARY KEY, ho_name TEXT NOT NULL, ho_decimal INTEGER NOT NULL);
CREATE TABLE pharmacies (ph_code TEXT PRIMARY KEY, phc_name TEXT NOT NULL);
CREATE TABLE outlets (ou_code TEXT PRIMARY KEY, ouc_desc TEXT NOT NULL, ou_type TEXT NOT NULL);
CREATE TABLE doctors (do_code TEXT NOT NULL, ho_code TEXT NOT NULL REFERENCES hospitals, doc_name TEXT NOT NULL, PRIMARY KEY (do_code, ho_code));
CREATE TABLE generics (ge_code TEXT PRIMARY KEY, ge_name TEXT NOT NULL);
CREATE TABLE medicines (me_code TEXT PRIMARY KEY, me_name TEXT NOT NULL, ge_code TEXT NOT NULL REFERENCES generics, unit_price REAL NOT NULL);
CREATE TABLE pharmacy_stock (ph_code TEXT NOT NULL REFERENCES pharmacies, me_code TEXT NOT NULL REFERENCES medicines, qty INTEGER NOT NULL, PRIMARY KEY (ph_code, me_code));
CREATE TABLE common_packages (co_code TEXT PRIMARY KEY, coc_desc TEXT NOT NULL);
CREATE TABLE common_package_lines (co_code TEXT NOT NULL REFERENCES common_packages, slno INTEGER NOT NULL, me_code TEXT NOT NULL REFERENCES medicines, qty INTEGER NOT NULL, PRIMARY KEY (co_code, slno));
CREATE TABLE med_requests (
    req_no TEXT PRIMARY KEY, ho_code TEXT NOT NULL, pt_no TEXT NOT NULL, do_code TEXT, ph_code TEXT, ou_code TEXT, priority TEXT,
    user_code TEXT, req_date TEXT NOT NULL, from_dialysis INTEGER NOT NULL, co_code TEXT, dis_advice TEXT,
    bmc_slno TEXT -- the pharmacy's bill serial, NULL until billed
);
CREATE TABLE med_request_lines (
    req_no TEXT NOT NULL REFERENCES med_requests, item_slno INTEGER NOT NULL, me_code TEXT NOT NULL REFERENCES medicines,
    qty INTEGER NOT NULL, unit_amount REAL NOT NULL,
    bill_no TEXT, -- NULL until billed
    PRIMARY KEY (req_no, item_slno)
);

INSERT INTO hospitals VALUES ('KN', 'KN General Hospital', 2);
INSERT INTO pharmacies VALUES ('PH01', 'Main Pharmacy'), ('PH02', 'Dialysis Pharmacy');
INSERT INTO outlets VALUES ('OU01', 'Dialysis Unit', 'I'), ('OU02', 'Nephrology Ward', 'I');
INSERT INTO doctors VALUES ('D001', 'KN', 'Anil Kumar'), ('D002', 'KN', 'Meera Nair');
INSERT INTO generics VALUES ('G001', 'Heparin'), ('G002', 'Erythropoietin'), ('G003', 'Iron Sucrose');
INSERT INTO medicines VALUES
    ('M001', 'Heparin 5000 IU Inj', 'G001', 45.5), ('M002', 'Heparin 1000 IU Inj', 'G001', 18),
    ('M003', 'Epoetin Alfa 4000 IU Inj', 'G002', 850), ('M004', 'Epoetin Beta 2000 IU Inj', 'G002', 620.25),
    ('M005', 'Iron Sucrose 100 mg Inj', 'G003', 210);
-- The dialysis pharmacy has no iron sucrose, which the first package holds.
INSERT INTO pharmacy_stock VALUES
    ('PH01', 'M001', 100), ('PH01', 'M002', 50), ('PH01', 'M003', 20), ('PH01', 'M004', 20), ('PH01', 'M005', 30),
    ('PH02', 'M001', 40), ('PH02', 'M002', 40), ('PH02', 'M003', 10), ('PH02', 'M004', 10), ('PH02', 'M005', 0);
INSERT INTO common_packages VALUES ('CP01', 'Dialysis Session Kit'), ('CP02', 'Anaemia Care');
INSERT INTO common_package_lines VALUES ('CP01', 1, 'M001', 2), ('CP01', 2, 'M005', 1), ('CP02', 1, 'M003', 1), ('CP02', 2, 'M005', 1);
-- An earlier request of the sample patient, billed by the pharmacy.
INSERT INTO med_requests VALUES ('KN000001', 'KN', 'IP000123', 'D001', 'PH01', 'OU01', 'H', 'NURSE1', '2026-12-01 09:30:00', 1, NULL, NULL, 'BM000001');
INSERT INTO med_request_lines VALUES ('KN000001', 1, 'M001', 2, 45.5, 'B000001'), ('KN000001', 2, 'M003', 1, 850, 'B000001');
