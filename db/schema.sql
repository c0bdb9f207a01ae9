CREATE TABLE IF NOT EXISTS RadiologyBooking (
    BK_SlNo text PRIMARY KEY,
    PatientNo text, Salutation text, PatientName text, Address1 text, Mobile text, ProName text, EquipmentName text,
    BookDate timestamp, FromTime timestamp, ToTime timestamp,
    Cancelled boolean DEFAULT false,
    Remarks text, UserCode text
);
