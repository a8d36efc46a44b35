CREATE TABLE op_consultation (opn_key serial PRIMARY KEY, visit_no text NOT NULL, pt_no text NOT NULL, do_code text NOT NULL);
CREATE TABLE user_profile (us_code text PRIMARY KEY, us_short_name text NOT NULL);
CREATE TABLE er_medication (
    sl_no serial PRIMARY KEY,
    opn_key integer NOT NULL REFERENCES op_consultation,
    medicine text NOT NULL,
    given_time timestamp,
    given_by text,
    checked_by text,
    us_code text
);

INSERT INTO user_profile VALUES ('NURSE1', 'Nurse Asha'), ('NURSE2', 'Nurse Binu');
INSERT INTO op_consultation (visit_no, pt_no, do_code) VALUES ('V1001', 'P1001', 'D01'), ('V1002', 'P1002', 'D01'), ('V1003', 'P1003', 'D01');
INSERT INTO er_medication (opn_key, medicine, given_time, given_by, checked_by) VALUES
    (1, 'Paracetamol 1 g IV', NULL, NULL, NULL),
    (1, 'Ondansetron 4 mg IV', NULL, NULL, NULL),
    (1, 'Normal saline 500 ml', NULL, NULL, NULL),
    (2, 'Diclofenac 75 mg IM', NULL, NULL, NULL),
    (2, 'Pantoprazole 40 mg IV', NULL, NULL, NULL),
    (2, 'Salbutamol nebulisation', NULL, NULL, NULL),
    (2, 'Tetanus toxoid 0.5 ml IM', '2026-01-10 09:30', 'NURSE2', 'NURSE2'),
    (3, 'Ceftriaxone 1 g IV', '2026-01-11 14:15', 'NURSE2', 'NURSE2');
