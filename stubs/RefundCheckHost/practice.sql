-- The practice data the refund check dialog of RefundCheckHost works on (entity 1): accounts, the refund credit
-- codes (RP the default for checks payable to the patient, P; RI for checks payable to the insurance, I) and the
-- refund check form, whose definition is Reports/RefundCheck_Report1.rdlc beside the program.
INSERT OR IGNORE INTO MedicsElite.Account (account, name) VALUES (1234, 'DOE, JOHN');
INSERT OR IGNORE INTO MedicsElite.Account (account, name) VALUES (1235, 'ROE, JANE');
INSERT OR IGNORE INTO MedicsElite.CreditCode (code, codeType, description, payTo, isDefault) VALUES ('RP', 'R', 'Refund to patient', 'P', 1);
INSERT OR IGNORE INTO MedicsElite.CreditCode (code, codeType, description, payTo, isDefault) VALUES ('RI', 'R', 'Refund to insurance', 'I', 1);
INSERT OR IGNORE INTO MedicsElite.FormCode (entity, code, formType, description, fileName) VALUES (1, 'CHK', 'R', 'Refund check', 'RefundCheck_Report1.rdlc');
