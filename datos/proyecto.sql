-- Project file (rutaArchivo): circuits, their cable costs, reference data and results.
CREATE TABLE Tipo_Circuito (
  IdTipoCircuito INTEGER PRIMARY KEY, nombreTipoCircuito TEXT, numeroConductores INTEGER);
INSERT INTO Tipo_Circuito VALUES (1, 'Monofásico', 2);
INSERT INTO Tipo_Circuito VALUES (2, 'Bifásico', 3);
INSERT INTO Tipo_Circuito VALUES (3, 'Trifásico', 3);
INSERT INTO Tipo_Circuito VALUES (4, 'Trifásico com neutro', 4);

CREATE TABLE Tipo_Cable (IdTipoCable INTEGER PRIMARY KEY, nombreTipoCable TEXT);
INSERT INTO Tipo_Cable VALUES (1, 'Unipolar');
INSERT INTO Tipo_Cable VALUES (2, 'Bipolar');
INSERT INTO Tipo_Cable VALUES (3, 'Tripolar');
INSERT INTO Tipo_Cable VALUES (4, 'Tetrapolar');

-- Cables that a circuit type takes with a cable type. A tripolar cable has no row for a
-- circuit with neutral.
CREATE TABLE Numero_Cables (IdTipoCable INTEGER, IdTipoCircuito INTEGER, numeroCables INTEGER);
INSERT INTO Numero_Cables VALUES (1, 1, 2), (1, 2, 3), (1, 3, 3), (1, 4, 4);
INSERT INTO Numero_Cables VALUES (2, 1, 1), (2, 2, 2), (2, 3, 2), (2, 4, 2);
INSERT INTO Numero_Cables VALUES (3, 1, 1), (3, 2, 1), (3, 3, 1);
INSERT INTO Numero_Cables VALUES (4, 1, 1), (4, 2, 1), (4, 3, 1), (4, 4, 1);

-- Standard sections in mm² and the copper weight in kg/km.
CREATE TABLE Cable (IdCable INTEGER PRIMARY KEY, seccionNominal REAL, peso REAL);
INSERT INTO Cable VALUES (1, 1.5, 13.3), (2, 2.5, 22.2), (3, 4, 35.6), (4, 6, 53.3),
  (5, 10, 88.9), (6, 16, 142), (7, 25, 222), (8, 35, 311), (9, 50, 445), (10, 70, 622),
  (11, 95, 845), (12, 120, 1067), (13, 150, 1334), (14, 185, 1645), (15, 240, 2134),
  (16, 300, 2667), (17, 400, 3556);

CREATE TABLE Circuito (
  IdCircuito INTEGER PRIMARY KEY AUTOINCREMENT, idTipoCircuito INTEGER, descripcion TEXT,
  tensionNominal REAL, seccionNominal REAL, longitud REAL, corrienteMaxima REAL,
  tasaAumentoAnualCarga REAL, temperaturaMaxima REAL, TemperaturaAmbienteMedia REAL,
  horasDiarias REAL, diasAnuales REAL, costoCable REAL, costoCalculo REAL,
  costoCableChecked BOOLEAN);

CREATE TABLE Costo_Cables_Circuito (
  IdCostoCableCircuito INTEGER PRIMARY KEY, IdCircuito INTEGER, IdCable INTEGER,
  costoCable REAL, costoInstalacion REAL);

CREATE TABLE Calculo (
  IdCalculo INTEGER PRIMARY KEY, idCircuito INTEGER, seccionNominal_Tecnico REAL,
  CI_Tecnico REAL, CJ_Tecnico REAL, CT_Tecnico REAL, seccionNominal_Optimo REAL,
  CI_Optimo REAL, CJ_Optimo REAL, CT_Optimo REAL, TiempoRetornoInversion REAL,
  ReduccionCO2 REAL);

CREATE TABLE DatosGenerales (
  idTipoCable INTEGER, fecha TEXT, descripcion TEXT, precioEnergia REAL,
  aumentoAnualCostoEnergia REAL, precioVariacionAnualDemanda REAL, tasaInteres REAL,
  vidaInstalacion REAL, emisionCO2K1 REAL, emisionCO2K2 REAL);
INSERT INTO DatosGenerales VALUES (4, '2026-12-15', 'Projeto exemplo', 0.1, 3, 0, 6, 20, 0.081, 4.09);

-- Copper at 20 °C.
CREATE TABLE DatosInternos (
  numeroCircuitos INTEGER, resistividadElectrica20C REAL, coeficienteTemperatura20C REAL,
  cantidadAuxiliar REAL);
INSERT INTO DatosInternos VALUES (1, 1.7241E-08, 0.00393, 1);
