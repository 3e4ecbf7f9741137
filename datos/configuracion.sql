-- Configuration file (rutaArchivoConf): the default inputs and the default cable costs.
CREATE TABLE Predeterminados (
  idTipoCable INTEGER, precioEnergia REAL, aumentoAnualCostoEnergia REAL,
  precioVariacionAnualDemanda REAL, tasaInteres REAL, vidaInstalacion REAL,
  emisionCO2K1 REAL, emisionCO2K2 REAL, idTipoCircuito INTEGER, tensionNominal REAL,
  seccionNominal REAL, longitud REAL, corrienteMaxima REAL, tasaAumentoAnualCarga REAL,
  temperaturaMaxima REAL, temperaturaAmbienteMedia REAL, horasDiarias REAL,
  diasAnuales REAL, costoCable REAL);
INSERT INTO Predeterminados VALUES (4, 0.1, 3, 0, 6, 20, 0.081, 4.09, 4, 380, 95, 100, 150, 1, 90, 40, 20, 200, 0.074);

-- IdCable refers to the Cable table of the project file.
CREATE TABLE Costo_Cables (
  IdCostoCable INTEGER PRIMARY KEY, IdCable INTEGER, seccionNominal REAL,
  costoCable REAL, costoInstalacion REAL);
INSERT INTO Costo_Cables VALUES (1, 9, 50, 3.70, 1.20);
INSERT INTO Costo_Cables VALUES (2, 10, 70, 5.18, 1.40);
INSERT INTO Costo_Cables VALUES (3, 11, 95, 7.03, 1.60);
INSERT INTO Costo_Cables VALUES (4, 12, 120, 8.88, 1.80);
