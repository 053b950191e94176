-- The assembly envelope library (005 IxmeMex EnvelopeLibrary): named envelopes with their dimensions and type.
CREATE TABLE AssemblyEnvelope (EnvelopeName TEXT PRIMARY KEY, EnvelopeDimension TEXT, EnvelopeType TEXT);
INSERT INTO AssemblyEnvelope VALUES ('D03', '2.2,1.8,1.2', 'Custom');
