-- Stand-in data for trying the page: the larger program's masters would hold these rows.
INSERT INTO LL_PARAMETER VALUES ('HO1', 'Y'), ('HO2', 'N') ON CONFLICT DO NOTHING;
INSERT INTO LL_CANCELREASON VALUES ('R01', 'Entered by mistake'), ('R02', 'Tailor not available') ON CONFLICT DO NOTHING;
INSERT INTO LL_TAILOR VALUES ('T01', 'Ravi Kumar'), ('T02', 'Anna O''Neil') ON CONFLICT DO NOTHING;
INSERT INTO LL_ITEM VALUES ('I01', 'Nurse Uniform', 150, 2.5), ('I02', 'Doctor Coat', 220.5, 3),
    ('I03', 'Patient Gown', 80, 1.75) ON CONFLICT DO NOTHING;
