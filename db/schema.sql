-- The blood bank tables that the Pending/Bulk Stock page reads and writes, with a few master rows.
CREATE TABLE bb_bloodgroup (code text PRIMARY KEY, name text NOT NULL);
CREATE TABLE bb_component (code text PRIMARY KEY, name text NOT NULL, expiry_days integer NOT NULL);
CREATE TABLE bb_type (code text PRIMARY KEY, name text NOT NULL);
CREATE TABLE bb_rack (code text PRIMARY KEY, name text NOT NULL);
CREATE TABLE bb_labtech (code text PRIMARY KEY, name text NOT NULL);
CREATE TABLE bb_supplier (code text PRIMARY KEY, name text NOT NULL, address text, phone text);
CREATE TABLE bb_parameter (hocode text PRIMARY KEY, bag_generation_type text);
CREATE TABLE mandatory_field (module text NOT NULL, mdc_screen text NOT NULL, mdc_field text NOT NULL);

CREATE TABLE bb_stock (
    stock_id serial PRIMARY KEY,
    category text NOT NULL,
    entry_date date NOT NULL,
    tech_code text,
    supplier_code text,
    user_code text,
    hocode text NOT NULL
);
CREATE TABLE bb_stock_bag (
    stock_id integer NOT NULL REFERENCES bb_stock,
    sort_order integer,
    blood_group text,
    component text,
    type_code text,
    bag_no text NOT NULL,
    final_bag_no text NOT NULL UNIQUE,
    segment_no text,
    lot_no text,
    blood_volume double precision,
    blood_per double precision,
    osob_screening text,
    expiry_date date,
    expiry_period_days integer,
    rack text,
    remarks text,
    bleeded_date timestamp
);

INSERT INTO bb_bloodgroup VALUES ('1', 'A+'), ('2', 'B+'), ('3', 'O+'), ('4', 'AB+'), ('5', 'O-');
INSERT INTO bb_component VALUES ('1', 'RBC', 42), ('2', 'FFP', 365), ('3', 'Platelets', 5);
INSERT INTO bb_type VALUES ('1', 'SAGM'), ('2', 'CPDA');
INSERT INTO bb_rack VALUES ('1', 'Rack A'), ('2', 'Rack B');
INSERT INTO bb_labtech VALUES ('T1', 'Anita Rao'), ('T2', 'John Mathew');
INSERT INTO bb_supplier VALUES ('S1', 'City Blood Centre', '12 Main Road', '0471 555 0101'),
                               ('S2', 'Red Cross Bank', '4 Park Street', '0471 555 0202');
INSERT INTO bb_parameter VALUES ('HO1', 'M');
INSERT INTO mandatory_field VALUES ('BB', 'ENTERBLEEDINGDETAILS', 'BB_Rack');
