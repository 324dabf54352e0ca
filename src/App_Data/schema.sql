CREATE TABLE doctor (docode text PRIMARY KEY, docname text NOT NULL);
CREATE TABLE surgery (srcode text PRIMARY KEY, srname text NOT NULL, srtype text NOT NULL DEFAULT '', hocode text NOT NULL);
CREATE TABLE surgeryfavourite (docode text REFERENCES doctor, srcode text REFERENCES surgery, PRIMARY KEY (docode, srcode));
