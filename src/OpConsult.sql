-- The outpatient consultations; closed is set by the rest of the hospital system.
CREATE TABLE IF NOT EXISTS op_consult (
    opn_key serial PRIMARY KEY,
    visit_sl_no text NOT NULL,
    patient_no text NOT NULL,
    doctor_code text NOT NULL,
    visit_date date NOT NULL,
    user_code text,
    special_comments varchar(3995),
    closed boolean NOT NULL DEFAULT false
);
