-- ValviZa's tables, the same for the local database (veltatia) and the web one (gestornet):
-- the columns that the program reads and writes. The bridge adds SKey and KeyDate where missing.
CREATE TABLE IF NOT EXISTS empresas (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Codigo VARCHAR(6), CPF VARCHAR(20), Nome VARCHAR(100), NomeFantasia VARCHAR(100),
  Endereco VARCHAR(100), Numero VARCHAR(10), Complemento VARCHAR(50), Bairro VARCHAR(50),
  Municipio VARCHAR(50), UF CHAR(2), CEP VARCHAR(10), Telefone VARCHAR(20), E_mail VARCHAR(100),
  HTTP VARCHAR(100), CRT VARCHAR(2), RegimeApuracao VARCHAR(20), InscricaoEstadual VARCHAR(20),
  InscricaoMunicipal VARCHAR(20), ApelidoPasta VARCHAR(50)
);
CREATE TABLE IF NOT EXISTS terminais (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  N_Terminal VARCHAR(10), WinCrypto VARCHAR(100)
);
CREATE TABLE IF NOT EXISTS configpn (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  N_Terminal VARCHAR(10), Codigo VARCHAR(50), Valor VARCHAR(255), DataUsuIND VARCHAR(8)
);
CREATE TABLE IF NOT EXISTS produtos (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  CodigoProduto VARCHAR(20), Descricao VARCHAR(120), Unidade VARCHAR(6), TipoItem VARCHAR(2),
  PrecoVenda DECIMAL(15,2), UCusto_NotaFiscalGeral DECIMAL(15,4), MCusto_NotaFiscalGeral DECIMAL(15,4),
  EstQuantidade_000001 DECIMAL(15,3), EstQuantidade_000002 DECIMAL(15,3), EstoqueTotal DECIMAL(15,3),
  KeyDate TIMESTAMP NULL DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP
);
CREATE TABLE IF NOT EXISTS produtos_precos (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  BigKey VARCHAR(30), CodigoProduto VARCHAR(20), PrecoVenda DECIMAL(15,2), DataAlteracao DATETIME
);
CREATE TABLE IF NOT EXISTS clientes (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Nome VARCHAR(100), DataNascimento DATE, Data_NascimentoIND VARCHAR(8)
);
CREATE TABLE IF NOT EXISTS contas_rp (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  BigKey VARCHAR(30), SKey VARCHAR(50),
  KeyDate TIMESTAMP NULL DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP
);
CREATE TABLE IF NOT EXISTS vendac (
  Id INT AUTO_INCREMENT PRIMARY KEY, Id_Chave VARCHAR(30)
);
CREATE TABLE IF NOT EXISTS vendai (
  Id INT AUTO_INCREMENT PRIMARY KEY, Id_Chave VARCHAR(30)
);
CREATE TABLE IF NOT EXISTS pagamentos (
  Id INT AUTO_INCREMENT PRIMARY KEY, Id_Chave VARCHAR(30)
);
CREATE TABLE IF NOT EXISTS produtos_inventario (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  CodigoLoja VARCHAR(6), CodigoProduto VARCHAR(20), DataInventario DATE, DataInventarioIND VARCHAR(8),
  Fechado CHAR(1), Unidade VARCHAR(6), EstoqueContado DECIMAL(15,3), Custo_NF DECIMAL(15,4),
  Calc_CustoMedio DECIMAL(15,4)
);
CREATE TABLE IF NOT EXISTS produtos_movestoquef (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  DataMovimento DATE, CodigoLoja VARCHAR(6), ID_Referencia VARCHAR(30), CodigoProduto VARCHAR(20),
  Quantidade DECIMAL(15,3), CodigoHistorico VARCHAR(30), Complemento VARCHAR(100), TipoES CHAR(1),
  CustoFiscal DECIMAL(15,4), Calc_SaldoEstoque DECIMAL(15,3), Calc_CNFiscal DECIMAL(15,2)
);
CREATE TABLE IF NOT EXISTS subprodutos (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  CodigoProduto VARCHAR(20), CodigoComponente VARCHAR(20), Quantidade DECIMAL(15,3)
);
CREATE TABLE IF NOT EXISTS fiscalc (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Id_Chave VARCHAR(30), TipoOperacao VARCHAR(20), DataEntrada DATE, NumeroNFe VARCHAR(20)
);
CREATE TABLE IF NOT EXISTS fiscali (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Id_Referencia VARCHAR(30), CodigoProduto VARCHAR(20), Quantidade DECIMAL(15,3), CustoNotaFiscal DECIMAL(15,4)
);
