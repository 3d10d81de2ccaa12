/*
 * Builds the editor's complete control tree and client markup whenever child controls are created.
 * It first fills the label fields from the selected language and the layout fields from the
 * selected design style. It then assembles a three-row outer table: two toolbar rows, the
 * contentEditable editing DIV, and a mode-tab strip. Hidden menus and dialogs are appended as
 * literal HTML, with ids and script calls prefixed by the control's or the DIV's client ID so they
 * pair with per-instance client functions. Labels and layout must be set before any markup is
 * built, because every later string reads them; hidden state fields and client script come last.
 */
using System;
using System.Drawing;
using System.Drawing.Design;
using System.Web.UI.Design;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls; 
using System.Web.UI.WebControls;
using System.ComponentModel.Design;
using System.ComponentModel;

namespace EasyWebEditorControl
{
	public partial class EasyWebEdit : System.Web.UI.WebControls.WebControl, INamingContainer
	{
		/// <summary>		
		/// CreateChildControls() is overrided to create the child controls.
		/// </summary>
		protected override void CreateChildControls()
		{
			// Removes child controls left from an earlier build, so a repeated call starts from an
			// empty collection. The long-lived fields used below (mainTable, the two toolbar
			// tables, EditorDIV, ImageFilePicker) are added back into the tree rather than created
			// anew.
			Controls.Clear();
			// The switch reads this local copy of language. The design-style blocks further down
			// compare the language field directly; both read the same value within one call.
			string lang = language;
			
			// Assigns the localized label fields for the chosen language. A value that matches no
			// case assigns nothing, so every label keeps whatever it held before. Labels are
			// concatenated unescaped into HTML text and into attributes quoted with ' or ". A
			// translation must therefore not contain the quote character of any attribute it lands
			// in, or that attribute ends early.
			switch (lang) 
			{
				// English assigns 72 label fields, from strCut to strHorizontalAlignment. strPrint
				// is not among them, so the print tooltip keeps its prior value here. The same
				// holds for the Spanish through Portuguese cases; only the last five cases assign
				// strPrint.
				case LANGUAGE_ENGLISH:
					// The field order in each case follows toolbar order: editing commands,
					// alignment and font decoration, lists and indent, colors, toggles, insert
					// buttons, then dialog and table-menu wording.
					strCut = "Cut";
					strCopy = "Copy";
					strPaste = "Paste";
					strPasteFromWord = "Paste from Word";
					strUndo = "Undo";
					strRedo = "Redo";
					strLeftJustify = "Left Justify";
					strCenter = "Center";
					strRightJustify = "Right Justify";
					strBoldText = "Bold Text";
					strItalicText = "Italic Text";
					strUnderlineText = "Underline Text";
					strInsertNumberedList = "Insert Numbered List";
					strInsertUnorderedList = "Insert Unordered List";
					strIndentText = "Indent Text";
					strOutdentText = "Outdent Text";
					strForegroundColor = "Foreground Color";
					strBackgroundColor = "Background Color";
					strGuidelinesOnOff = "Guidelines on/off";
					strToggleBrP = "Toggle <P>/<BR>";
					strSubscriptText = "Subscript Text";
					strSuperscriptText = "Superscript Text";
					strInsertImage = "Insert Image";
					strInsertTable = "Insert Table";
					strCreateLink = "Create Link";
					strHorizontalRow = "Horizontal Row";
					strStyle = "Style";
					strFont = "Font";
					strSize = "Size";
					strNormal = "Normal";
					strNone = "None";
					strImageSource = "Images source";
					strAlternativeText = "Alternative text";
					strHeight = "Height";
					strWidth = "Width";
					strAlignment = "Alignment";
					strHorizontalSpace = "Horizontal space";
					strVerticalSpace = "Vertical space"; 
					strBorder = "Border";
					strCancel = "Cancel";
					strApply = "Apply";
					strLeft = "Left";
					strRight = "Right";
					strSelectAFile = "Select a file"; 
					strRootDirectory = "Root Directory";
					strUploadAFile = "Upload a file";
					strCreateNewFolder = "Create new folder";
					strFileName = "File name";
					strModified = "Modified";
					strAction = "Action";
					strDelete = "Delete";
					strRename = "Rename";
					strView = "View";
					strUpdate = "Update";
					strRows = "Rows";
					strColumns = "Columns";
					strTableAttributes = "Table attributes";
					strBorderSize = "Border size";
					strBorderColor = "Border color";
					strCellPadding = "Cell padding";
					strCellSpacing = "Cell spacing"; 
					strEditTableProperties = "Edit table properties";
					strEditCellProperties = "Edit cell properties";
					strInsertColumnRight = "Insert column to the right";
					strInsertColumnLeft = "Insert column to the left";
					strInsertRowAbove = "Insert row above";
					strInsertRowBelow = "Insert row below";
					strDeleteRow = "Delete row";
					strDeleteColumn = "Delete column";
					strIncreaseColumnSpan = "Increase column span";
					strDecreaseColumnSpan = "Decrease column span"; 
					strHorizontalAlignment = "Horizontal alignment"; 
					break;
				// Spanish labels for the same 72 fields, in the same order. A new label field
				// needs an assignment in every case; a language that lacks one keeps the field's
				// previous value.
				case LANGUAGE_SPANISH:
					strCut = "Cortar";
					strCopy = "Copiar";
					strPaste = "Pegar";
					strPasteFromWord = "Copiar a Word";
					strUndo = "Deshacer"; 
					strRedo = "Rehacer";
					strLeftJustify = "Alinear a la izquierda";
					strCenter = "Centrar";
					strRightJustify = "Alinear a la derecha";
					strBoldText = "Negrita";
					strItalicText = "Cursiva";
					strUnderlineText = "Subrayado";
					strInsertNumberedList = "Insertar lista numerada";
					strInsertUnorderedList = "Insertar lista con viñetas";
					strIndentText = "Aumentar sangría";
					strOutdentText = "Reducir sangría"; 
					strForegroundColor = "Color de texto";
					strBackgroundColor = "Color de fondo";
					strGuidelinesOnOff = "Líneas guías si/no";
					strToggleBrP = "Intercambiar <p>/<br>";
					strSubscriptText = "Subindice";
					strSuperscriptText = "Superíndice";
					strInsertImage = "Insertar Imagen";
					strInsertTable = "Insertar tabla";
					strCreateLink = "Crear Link";
					strHorizontalRow = "Línea horizontal";
					strStyle = "Estilo";
					strFont = "Fuente";
					strSize = "Tamaño";
					strNormal = "Normal";
					strNone = "Ninguno";
					strImageSource = "Archivo Fuente de la Imagen";
					strAlternativeText = "Texto Alternativo";
					strHeight = "Alto";
					strWidth = "Ancho";
					strAlignment = "Alineación";
					strHorizontalSpace = "Espacio Horizontal";
					strVerticalSpace = "Espacio Vertical"; 
					strBorder = "Borde";
					strCancel = "Cancelar";
					strApply = "Aplicar";
					strLeft = "Izquierda";
					strRight = "Derecha";
					strSelectAFile = "Selecciar una archivo"; 
					strRootDirectory = "Directorio Principal";
					strUploadAFile = "Subir un Archivo";
					strCreateNewFolder = "Crear una Carpeta";
					strFileName = "Nombre del archivo";
					strModified = "Modificar";
					strAction = "Acción";
					strDelete = "Borrar";
					strRename = "Renombrar";
					strView = "Ver";
					strUpdate = "Actualizar";
					strRows = "Filas";
					strColumns = "Columnas";
					strTableAttributes = "Propiedades de tabla";
					strBorderSize = "Tamaño del borde";
					strBorderColor = "Color del borde";
					strCellPadding = "Relleno de celdas";
					strCellSpacing = "Espacio entre celdas"; 
					strEditTableProperties = "Editar propiedades de la tabla";
					strEditCellProperties = "Editar propiedades de la celda";
					strInsertColumnRight = "Insertar columna a la Derecha";
					strInsertColumnLeft = "Insertar columna a la Izquierda";
					strInsertRowAbove = "Insertar fila Arriba";
					strInsertRowBelow = "Insertar fila Debajo";
					strDeleteRow = "Eliminar fila";
					strDeleteColumn = "Eliminar columna";
					strIncreaseColumnSpan = "Aumentar ancho de columna";
					strDecreaseColumnSpan = "Disminuir ancho de columna"; 
					strHorizontalAlignment = "Alineación horizontal"; 
					break;
				// French labels, same 72 fields. strUndo and strCancel hold the same word here, so
				// the Undo tooltip and the dialogs' Cancel buttons read alike.
				case LANGUAGE_FRENCH:
					strCut = "Couper";
					strCopy = "Copier";
					strPaste = "Coller";
					strPasteFromWord = "Coller depuis Word";
					strUndo = "Annuler"; 
					strRedo = "Rétablir";
					strLeftJustify = "Aligné à gauche";
					strCenter = "Centré";
					strRightJustify = "Aligné à droite";
					strBoldText = "Gras";
					strItalicText = "Italique";
					strUnderlineText = "Souligné";
					strInsertNumberedList = "Numérotation";
					strInsertUnorderedList = "Puces";
					strIndentText = "Augmenter le retrait";
					strOutdentText = "Diminuer le retrait"; 
					strForegroundColor = "Couleur de police";
					strBackgroundColor = "Couleur de remplissage";
					strGuidelinesOnOff = "Afficher/Masquer le quadrillage";
					strToggleBrP = "Alterner <P>/<br>";
					strSubscriptText = "Indice";
					strSuperscriptText = "Exposant";
					strInsertImage = "Insérer une image";
					strInsertTable = "Insérer un tableau";
					strCreateLink = "Insérer un lien hypertexte";
					strHorizontalRow = "Insérer une barre horizontale";
					strStyle = "Style";
					strFont = "Police";
					strSize = "Taille de la police";
					strNormal = "Normal";
					strNone = "Aucun";
					strImageSource = "Image source";
					strAlternativeText = "Autre texte";
					strHeight = "Hauteur";
					strWidth = "Largeur";
					strAlignment = "Alignement";
					strHorizontalSpace = "Espace insécable";
					strVerticalSpace = "Saut de ligne"; 
					strBorder = "Bordure";
					strCancel = "Annuler";
					strApply = "Appliquer";
					strLeft = "Gauche";
					strRight = "Droite";
					strSelectAFile = "Sélectionner un fichier"; 
					strRootDirectory = "Répertoire racine";
					strUploadAFile = "Charger un fichier";
					strCreateNewFolder = "Créer un nouveau dossier";
					strFileName = "Nom du fichier";
					strModified = "Modifié";
					strAction = "Action";
					strDelete = "Effacer";
					strRename = "Renommer";
					strView = "Voir";
					strUpdate = "Mettre à jour";
					strRows = "Lignes";
					strColumns = "Colonnes";
					strTableAttributes = "Attributs du tableau";
					strBorderSize = "Taille de la bordure";
					strBorderColor = "Couleur de la bordure";
					strCellPadding = "Remplissage";
					strCellSpacing = "Espace de cellule"; 
					strEditTableProperties = "Modifier les propriétés du tableau";
					strEditCellProperties = "Editar propiedades de la celda";
					strInsertColumnRight = "Insérer colonnes à droite";
					strInsertColumnLeft = "Insérer colonnes à gauche";
					strInsertRowAbove = "Insérer lignes au-dessus";
					strInsertRowBelow = "Insérer lignes en-dessous";
					strDeleteRow = "Supprimer lignes";
					strDeleteColumn = "Supprimer colonnes";
					strIncreaseColumnSpan = "Augmenter la largeur de la colonne";
					strDecreaseColumnSpan = "Diminuer la largeur de la colonne"; 
					strHorizontalAlignment = "Alignement horizontal"; 
					break;
				// Italian labels. The design-style switch below sets the table menu to 200 wide
				// for this language in the compact, classic and default styles, and re-assigns the
				// 8pt font.
				case LANGUAGE_ITALIAN:
					strCut = "Taglia";
					strCopy = "Copia";
					strPaste = "Incolla";
					strPasteFromWord = "incolla da Word";
					strUndo = "Annulla"; 
					strRedo = "Ripristina";
					strLeftJustify = "Allinea a sinistra";
					strCenter = "Centra";
					strRightJustify = "Allinea a destra";
					strBoldText = "Grassetto";
					strItalicText = "Corsivo";
					strUnderlineText = "Sottolineato";
					strInsertNumberedList = "Inserisci Elenco Numerato";
					strInsertUnorderedList = "Inserisci Elenco Puntato";
					strIndentText = "Aumenta Rientro";
					strOutdentText = "Riduci Rientro"; 
					strForegroundColor = "Colore Carattere";
					strBackgroundColor = "Evidenzia";
					strGuidelinesOnOff = "Mostra/Nascondi Griglia";
					strToggleBrP = "Attiva <p>/<br>";
					strSubscriptText = "Pedice";
					strSuperscriptText = "Apice";
					strInsertImage = "Inserisci Immagine";
					strInsertTable = "Inserisci Testo";
					strCreateLink = "Crea Link";
					strHorizontalRow = "Linea Orizzontale";
					strStyle = "Stile";
					strFont = "Tipo di Carattere";
					strSize = "Dimensione Carattere";
					strNormal = "Normale";
					strNone = "Nessuno";
					strImageSource = "Origine Immagine";
					strAlternativeText = "Testo Alternativo";
					strHeight = "Altezza";
					strWidth = "Larghezza";
					strAlignment = "Allineamento";
					strHorizontalSpace = "Spaziatura Orizzontale";
					strVerticalSpace = "Spaziatura Verticale"; 
					strBorder = "Bordo";
					strCancel = "Annulla";
					strApply = "Applica";
					strLeft = "Sinistra";
					strRight = "Destra";
					strSelectAFile = "Seleziona un file"; 
					strRootDirectory = "Cartella Principale";
					strUploadAFile = "Carica un file";
					strCreateNewFolder = "Crea nuova cartella";
					strFileName = "Nome File";
					strModified = "Modificato";
					strAction = "Azione";
					strDelete = "Elimina";
					strRename = "Rinomina";
					strView = "Vedi";
					strUpdate = "Aggiorna";
					strRows = "Righe";
					strColumns = "Colonne";
					strTableAttributes = "Attributi della Tabella";
					strBorderSize = "Spessore Bordo";
					strBorderColor = "Colore Bordo";
					strCellPadding = "Spaziatura interna Celle";
					strCellSpacing = "Spaziatura tra Celle"; 
					strEditTableProperties = "Modifica proprietà tabella";
					strEditCellProperties = "Modifica proprietà cella";
					strInsertColumnRight = "Inserisci colonna a destra";
					strInsertColumnLeft = "Inserisci colonna a sinistra";
					strInsertRowAbove = "Inserisci riga sopra";
					strInsertRowBelow = "Inserisci riga sotto";
					strDeleteRow = "Elimina riga";
					strDeleteColumn = "Elimina colonna";
					strIncreaseColumnSpan = "Incrementa spaziatura colonna";
					strDecreaseColumnSpan = "Riduci spaziatura colonna"; 
					strHorizontalAlignment = "Allineamento orizzontale"; 
					break;
				// Russian labels in Cyrillic. The design-style switch gives this language a wider
				// table menu for its longer labels: 220 at 7pt (compact and default), 250 at 8pt
				// (large), 230 at 7pt (classic).
				case LANGUAGE_RUSSIAN:
					strCut = "Вырезать";
					strCopy = "Копировать";
					strPaste = "Вставить";
					strPasteFromWord = "Вставить из Word";
					strUndo = "Отменить"; 
					strRedo = "Повторить";
					strLeftJustify = "По левому краю";
					strCenter = "По центру";
					strRightJustify = "По правому краю";
					strBoldText = "Полужирный текст";
					strItalicText = "Курсив";
					strUnderlineText = "Подчеркнутый текст";
					strInsertNumberedList = "Вставить нумерованный список";
					strInsertUnorderedList = "Вставить маркированный список";
					strIndentText = "Текст с отступом";
					strOutdentText = "Текст без отступа"; 
					strForegroundColor = "Цвет шрифта";
					strBackgroundColor = "Выделение цветом";
					strGuidelinesOnOff = "Разметку вкл./выкл.";
					strToggleBrP = "Переключить <p>/<br>";
					strSubscriptText = "Подстрочный текст";
					strSuperscriptText = "Надстрочный текст";
					strInsertImage = "Вставить рисунок";
					strInsertTable = "Вставить таблицу";
					strCreateLink = "Вставить гиперссылку";
					strHorizontalRow = "Горизотнальная линия";
					strStyle = "Стиль";
					strFont = "Шрифт";
					strSize = "Размер";
					strNormal = "Нормальный";
					strNone = "По умолчанию ";
					strImageSource = "Источник рисунка";
					strAlternativeText = "Альтернативный текст";
					strHeight = "Высота";
					strWidth = "Ширина";
					strAlignment = "Выравнивание";
					strHorizontalSpace = "Горизонтальный интервал";
					strVerticalSpace = "Междустрочный интервал";	
					strBorder = "Границы";
					strCancel = "Отменить";
					strApply = "Применить";
					strLeft = "Выровнять по левому краю";
					strRight = "Выровнять по правому краю";
					strSelectAFile = "Выбрать файл"; 
					strRootDirectory = "Корневой каталог";
					strUploadAFile = "Обновить файл";
					strCreateNewFolder = "Создать новую папку";
					strFileName = "Имя файла";
					strModified = "Изменен";
					strAction = "Действие";
					strDelete = "Удалить";
					strRename = "Переименовать";
					strView = "Обзор";
					strUpdate = "Изменить";
					strRows = "Строки";
					strColumns = "Столбцы";
					strTableAttributes = "Атрибуты таблицы";
					strBorderSize = "Толщина границы";
					strBorderColor = "Цвет границы";
					strCellPadding = "Вертикальный интервал между ячейками";
					strCellSpacing = "Горизонтальный интервал между ячейками"; 
					strEditTableProperties = "Изменить свойства таблицы";
					strEditCellProperties = "Изменить свойства ячейки";
					strInsertColumnRight = "Добавить столбец справа";
					strInsertColumnLeft = "Добавить столбец слева";
					strInsertRowAbove = "Добавить строку сверху";
					strInsertRowBelow = "Добавить строку снизу";
					strDeleteRow = "Удалить строку";
					strDeleteColumn = "Удалить столбец";
					strIncreaseColumnSpan = "Увеличить промежуток между столбцами";
					strDecreaseColumnSpan = "Уменьшить промежуток между столбцами"; 
					strHorizontalAlignment = "Выровнять по ширине"; 
					break;
				// German labels. strAction, strCellPadding and strIncreaseColumnSpan end with a
				// space that appears verbatim in tooltips and dialog text. Below, the menu becomes
				// 200 wide at 7pt, except in the large style, where it is 240 and the font stays
				// 8pt.
				case LANGUAGE_GERMAN:
					strCut = "Ausschneiden";
					strCopy = "Kopieren";
					strPaste = "Einfügen";
					strPasteFromWord = "einfügen aus Word";
					strUndo = "Rückgängig"; 
					strRedo = "Wiederherstellen";
					strLeftJustify = "Linksbündig";
					strCenter = "Zentriert";
					strRightJustify = "Rechtsbündig";
					strBoldText = "Fett";
					strItalicText = "Kursiv";
					strUnderlineText = "Unterstrichen";
					strInsertNumberedList = "Nummerierte Liste einfügen";
					strInsertUnorderedList = "Unnummerierte Liste einfügen";
					strIndentText = "Einzug vergrössern";
					strOutdentText = "Einzug verkleinern"; 
					strForegroundColor = "Vordergrundfarbe";
					strBackgroundColor = "Hintergrundfarbe";
					strGuidelinesOnOff = "Hilfslinien ein/aus";
					strToggleBrP = "<p>/<br> umschalten";
					strSubscriptText = "Tiefgestellt";
					strSuperscriptText = "Hochgestellt";
					strInsertImage = "Bild einfügen";
					strInsertTable = "Tabelle einfügen";
					strCreateLink = "Link erstellen";
					strHorizontalRow = "Horizontale Linie";
					strStyle = "Stil";
					strFont = "Schriftart";
					strSize = "Grösse";
					strNormal = "Normal";
					strNone = "Kein";
					strImageSource = "Bildquelle";
					strAlternativeText = "Alternativer Text";
					strHeight = "Höhe";
					strWidth = "Breite";
					strAlignment = "Ausrichtung";
					strHorizontalSpace = "Horizontaler Abstand";
					strVerticalSpace = "Vertikaler Abstand";	
					strBorder = "Rahmen";
					strCancel = "Abbrechen";
					strApply = "Anwenden";
					strLeft = "Links";
					strRight = "Rechts";
					strSelectAFile = "Datei wählen"; 
					strRootDirectory = "Stammverzeichnis";
					strUploadAFile = "Datei";
					strCreateNewFolder = "Neuer Ordner anlegen";
					strFileName = "Dateiname";
					strModified = "Geändert";
					strAction = "Aktion ";
					strDelete = "Löschen";
					strRename = "Umbenennen";
					strView = "Ansicht";
					strUpdate = "Aktualisieren";
					strRows = "Reihen";
					strColumns = "Spalten";
					strTableAttributes = "Tabellen Attribute";
					strBorderSize = "Rahmenstärke";
					strBorderColor = "Rahmenfarbe";
					strCellPadding = "Textabstand ";
					strCellSpacing = "Zellenabstand"; 
					strEditTableProperties = "Tabellen Eigenschaften bearbeiten";
					strEditCellProperties = "Zellen Eigenschaften bearbeiten";
					strInsertColumnRight = "Spalten nach rechts einfügen";
					strInsertColumnLeft = "Spalten nach links einfügen";
					strInsertRowAbove = "Zeilen oberhalb einfügen";
					strInsertRowBelow = "Zeilen unterhalb einfügen";
					strDeleteRow = "Zeile löschen";
					strDeleteColumn = "Spalte löschen";
					strIncreaseColumnSpan = "Zellen verbinden ";
					strDecreaseColumnSpan = "Zellen teilen";
					strHorizontalAlignment = "Horizontale Ausrichtung";
					break;
				// Dutch labels. No width test exists below for this language, so the table menu
				// keeps the style's base width: 170, or 210 in the large style.
				case LANGUAGE_DUTCH:
					strCut = "Knippen";
					strCopy = "Kopieren";
					strPaste = "Plakken";
					strPasteFromWord = "Plakken vanuit Word";
					strUndo = "Ongedaan maken"; 
					strRedo = "Opnieuw";
					strLeftJustify = "Links uitlijnen";
					strCenter = "Centreren";
					strRightJustify = "Rechts uitlijnen";
					strBoldText = "Vet";
					strItalicText = "Cursief";
					strUnderlineText = "Onderstrepen";
					strInsertNumberedList = "Nummering";
					strInsertUnorderedList = "Opsommingstekens";
					strIndentText = "Inspringing vergroten";
					strOutdentText = "Inspringing verkleinen"; 
					strForegroundColor = "Kleuren";
					strBackgroundColor = "Markeren";
					strGuidelinesOnOff = "Guidelines aan/uit";
					strToggleBrP = "Schakelaar <P>/<BR>";
					strSubscriptText = "Subscript";
					strSuperscriptText = "Superscript";
					strInsertImage = "Afbeelding invoegen";
					strInsertTable = "Tabel invoegen";
					strCreateLink = "Hyperlink";
					strHorizontalRow = "Horizontale streep";
					strStyle = "Stijl";
					strFont = "Lettertype";
					strSize = "Lettergrootte";
					strNormal = "Normaal";
					strNone = "Geen";
					strImageSource = "Lokatie van de afbeelding";
					strAlternativeText = "Alternatieve tekst";
					strHeight = "Hoogte";
					strWidth = "Breedte";
					strAlignment = "Positionering";
					strHorizontalSpace = "Horizontale ruimte";
					strVerticalSpace = "Vertikale ruimte"; 
					strBorder = "Randdikte";
					strCancel = "Annuleren";
					strApply = "Toepassen";
					strLeft = "Links";
					strRight = "Rechts";
					strSelectAFile = "Selecteer een bestand"; 
					strRootDirectory = "Root Map";
					strUploadAFile = "Een bestand uploaden";
					strCreateNewFolder = "Nieuwe Map";
					strFileName = "Bestandsnaam";
					strModified = "Gewijzigd";
					strAction = "Actie";
					strDelete = "Verwijder";
					strRename = "Hernoem";
					strView = "Bekijk";
					strUpdate = "Update";
					strRows = "Rijen";
					strColumns = "Kolommen";
					strTableAttributes = "Tabel eigenschappen";
					strBorderSize = "Randdikte";
					strBorderColor = "Randkleur";
					strCellPadding = "Cell padding";
					strCellSpacing = "Cell spacing"; 
					strEditTableProperties = "Bewerk tabel";
					strEditCellProperties = "Bewerk cel";
					strInsertColumnRight = "Kolom invoegen rechts";
					strInsertColumnLeft = "Kolom invoegen links";
					strInsertRowAbove = "Rij invoegen boven";
					strInsertRowBelow = "Rij invoegen onder";
					strDeleteRow = "Rij verwijderen";
					strDeleteColumn = "Kolom verwijderen";
					strIncreaseColumnSpan = "Colspan vergroten";
					strDecreaseColumnSpan = "Colspan verkleinen"; 
					strHorizontalAlignment = "Horizontale positionering"; 
					break;
				// Polish labels; strApply keeps the English word. Below, the menu becomes 200 wide
				// at 7pt in the compact, classic and default styles, and 240 in the large style.
				case LANGUAGE_POLISH:
					strCut = "Wytnij";
					strCopy = "Kopiuj";
					strPaste = "Wklej";
					strPasteFromWord = "";
					strUndo = "Cofnij"; 
					strRedo = "Przywróc Cofnij";
					strLeftJustify = "Justowanie Do Lewej";
					strCenter = "Wysrodkuj";
					strRightJustify = "Justowanie Do Prawej";
					strBoldText = "Pogrubienie";
					strItalicText = "Kursywa";
					strUnderlineText = "Podkreslenie";
					strInsertNumberedList = "Lista Numerowana";
					strInsertUnorderedList = "Lista Punktujaca";
					strIndentText = "Wciecie Tekstu";
					strOutdentText = "Wyciecie Tekstu"; 
					strForegroundColor = "Kolor Fontów";
					strBackgroundColor = "Kolor Tla";
					strGuidelinesOnOff = "Obramowania";
					strToggleBrP = "Przelacz <P> na <BR>";
					strSubscriptText = "Indeks Dolny";
					strSuperscriptText = "Indeks Górny";
					strInsertImage = "Zalacz Obraz";
					strInsertTable = "Wstaw tabelê";
					strCreateLink = "Utwórz hiperlacze";
					strHorizontalRow = "Pozioma linia";
					strStyle = "Styl";
					strFont = "Czcionka";
					strSize = "Rozmiar";
					strNormal = "Standardowy";
					strNone = "Zaden";
					strImageSource = "Zródlo obrazka";
					strAlternativeText = "Tekst zastêpczy";
					strHeight = "Wysokosc";
					strWidth = "Szerokosc";
					strAlignment = "Wyrównanie";
					strHorizontalSpace = "Odstêp w poziomie";
					strVerticalSpace = "Odstêp w pionie"; 
					strBorder = "Krawedz";
					strCancel = "Anuluj";
					strApply = "Apply";
					strLeft = "Lewo";
					strRight = "Prawo";
					strSelectAFile = "Wybierz plik"; 
					strRootDirectory = "Katalog glówny";
					strUploadAFile = "Wstaw plik";
					strCreateNewFolder = "Utwórz nowy katalog";
					strFileName = "Nazwa pliku";
					strModified = "Zmieniony";
					strAction = "Czynnosc";
					strDelete = "Usun";
					strRename = "Zmien nazwe";
					strView = "Podglad";
					strUpdate = "Zmien";
					strRows = "Wiersze";
					strColumns = "Kolumny";
					strTableAttributes = "Wlasciowosci tabeli";
					strBorderSize = "Rozmiar krawedzi";
					strBorderColor = "Kolor krawedzi";
					strCellPadding = "Margines komórki";
					strCellSpacing = "Odstep pomiedzy komórkami"; 
					strEditTableProperties = "Wlasciwosci edytowanej tabeli";
					strEditCellProperties = "Wlasciwosci edytowanej komórki";
					strInsertColumnRight = "Wstaw kolumne do prawej";
					strInsertColumnLeft = "Wstaw kolumne z lewej";
					strInsertRowAbove = "Wstaw wiersz ponad";
					strInsertRowBelow = "Wstaw wiersz ponizej";
					strDeleteRow = "Usun wiersz";
					strDeleteColumn = "Usun kolumne";
					strIncreaseColumnSpan = "Zwieksz odstep pomiedzy kolumnami";
					strDecreaseColumnSpan = "Zmniejsz odstep pomiedzy kolumnami"; 
					strHorizontalAlignment = "Poziome wyrównanie"; 
					break;
				// Swedish labels. Like Dutch, Norwegian, Danish, Turkish and Icelandic, Swedish
				// matches none of the width tests below.
				case LANGUAGE_SWEDISH:
					strCut = "Klipp ut";
					strCopy = "Kopiera";
					strPaste = "Klistra in";
					strPasteFromWord = "Klistra in från Word";
					strUndo ="Ångra";
					strRedo = "Gör om";
					strLeftJustify = "Vänsterjustera";
					strCenter = "Centrera";
					strRightJustify = "Högerjustera";
					strBoldText = "Fet";
					strItalicText = "Kursiv";
					strUnderlineText = "Understruken";
					strInsertNumberedList = "Infoga numrerad lista";
					strInsertUnorderedList = "Infoga punktlista";
					strIndentText = "Öka indrag";
					strOutdentText = "Minska indrag"; 
					strForegroundColor = "Teckenfärg";
					strBackgroundColor = "Färgöverstrykning";
					strGuidelinesOnOff = "Hjälplinjer av/på";
					strToggleBrP = "Skifta <p>/<br>";
					strSubscriptText = "Nedsänkt text";
					strSuperscriptText = "Upphöjd text";
					strInsertImage = "Infoga bild";
					strInsertTable = "Infoga tabell";
					strCreateLink = "Infoga hyperlänk";
					strHorizontalRow = "Vågrät linje";
					strStyle ="Formatmall";
					strFont ="Teckensnitt";
					strSize ="Storlek";
					strNormal ="Normal";
					strNone = "Ingen";
					strImageSource = "Bildkälla";
					strAlternativeText = "Alternativ text";
					strHeight = "Höjd";
					strWidth = "Bredd";
					strAlignment = "Justera";
					strHorizontalSpace = "Vågrätt avstånd";
					strVerticalSpace = "Lodrätt avstånd";
					strBorder = "Kantlinje";
					strCancel = "Avbryt";
					strApply = "Bekräfta";
					strLeft = "Vänster";
					strRight = "Höger";
					strSelectAFile = "Välj en fil";
					strRootDirectory = "Rotfolder";
					strUploadAFile = "Ladda upp fil";
					strCreateNewFolder = "Skapa ny folder";
					strFileName = "Filnamn";
					strModified = "Ändrad";
					strAction = "Åtgärd";
					strDelete = "Ta bort";
					strRename = "Byt namn";
					strView = "Visa";
					strUpdate = "Uppdatera";
					strRows = "Rader";
					strColumns = "Kolumner";
					strTableAttributes = "Tabellegenskaper";
					strBorderSize = "Kantstorlek";
					strBorderColor = "Kantfärg";
					strCellPadding = "Cellutfyllnad";
					strCellSpacing = "Cellavstånd";
					strEditTableProperties = "Ändra tabellegenskaper";
					strEditCellProperties = "Ändra cellegenskaper";
					strInsertColumnRight = "Infoga kolumn åt höger";
					strInsertColumnLeft = "Infoga kolumn åt vänster";
					strInsertRowAbove = "Infoga rad ovanför";
					strInsertRowBelow = "Infoga rad under";
					strDeleteRow = "Ta bort rad";
					strDeleteColumn = "Ta bort kolumn";
					strIncreaseColumnSpan = "Sammanfoga celler";
					strDecreaseColumnSpan = "Dela celler"; 
					strHorizontalAlignment = "Vågrät justering"; 
					break;
				// Norwegian labels for the same 72 fields; strPrint stays unassigned, and the menu
				// keeps the base width.
				case LANGUAGE_NORWEGIAN:
					strCut = "Klipp ut";
					strCopy = "Kopier";
					strPaste = "Lim inn";
					strPasteFromWord = "Lim inn fra Word";
					strUndo = "Angre";
					strRedo = "Gjør om";
					strLeftJustify = "Venstrejuster";
					strCenter = "Midtstill";
					strRightJustify = "Høyrejuster";
					strBoldText = "Fet";
					strItalicText = "Kursiv";
					strUnderlineText = "Understreking";
					strInsertNumberedList = "Nummerering";
					strInsertUnorderedList = "Punkt";
					strIndentText = "Reduser innrykk";
					strOutdentText = "Øk innrykk"; 
					strForegroundColor = "Skriftfarge";
					strBackgroundColor = "Bakgrunnsfarge";
					strGuidelinesOnOff = "Retningslinjer på/av";
					strToggleBrP = "Bytt mellom <p>/<br>";
					strSubscriptText = "Senket skrift";
					strSuperscriptText = "Hevet skrift";
					strInsertImage = "Sett inn bilde";
					strInsertTable = "Sett inn tabell";
					strCreateLink = "Lag hyperkobling";
					strHorizontalRow = "Horisontal strek";
					strStyle = "Stil";	
					strFont = "Skrift";	
					strSize = "Skriftstørrelse";	
					strNormal = "Normal";	
					strNone = "Ingen";	
					strImageSource = "Bilde kilde";
					strAlternativeText = "Alternativ tekst";
					strHeight = "Høyde";	
					strWidth = "Bredde";	
					strAlignment = "Vannrett justering";
					strHorizontalSpace = "Horisontalt mellomrom";
					strVerticalSpace = "Vertikalt mellomrom";	
					strBorder = "Kantlinje";
					strCancel = "Avbryt";
					strApply = "Bruk";
					strLeft = "Venstre";
					strRight = "Høyre";
					strSelectAFile = "Velg fil"; 
					strRootDirectory = "Rot katalog";
					strUploadAFile = "Last opp fil";
					strCreateNewFolder = "Ny mappe";
					strFileName = "Filnavn";
					strModified = "Endret";
					strAction = "Handling";	
					strDelete = "Slett";	
					strRename = "Gi nytt navn";	
					strView = "Vis";	
					strUpdate = "Oppdater";	
					strRows = "Rader";	
					strColumns = "Kolonner";
					strTableAttributes = "Tabellatributter";	
					strBorderSize = "Linjetykkelse";	
					strBorderColor = "Linjefarge";	
					strCellPadding = "Cellemarger";	
					strCellSpacing = "Celleavstand";	
					strEditTableProperties = "Egenskaper for tabell";
					strEditCellProperties = "Egenskaper for celle";
					strInsertColumnRight = "Sett inn kolonne til høyre";
					strInsertColumnLeft = "Sett inn kolonne til venstre";
					strInsertRowAbove = "Sett inn rad over";
					strInsertRowBelow = "Sett inn rad under";
					strDeleteRow = "Slett rad";
					strDeleteColumn = "Slett kolonne";
					strIncreaseColumnSpan = "Slå sammen celler";
					strDecreaseColumnSpan = "Del celler"; 
					strHorizontalAlignment = "Horisontal justering"; 
					break;
				// Danish labels. As in French, strUndo and strCancel share one word. The menu
				// keeps the base width.
				case LANGUAGE_DANISH:
					strCut = "Klip";
					strCopy = "Kopier";	
					strPaste = "Sæt ind";
					strPasteFromWord = "Indsæt fra Word";
					strUndo = "Fortryd";
					strRedo = "Gentag";
					strLeftJustify = "Venstrejusteret";
					strCenter = "Centreret";
					strRightJustify = "Højrejusteret";
					strBoldText = "Fed";
					strItalicText = "Kursiv";
					strUnderlineText = "Understregning";
					strInsertNumberedList = "Indsæt nummereret liste";
					strInsertUnorderedList = "Indsæt unummereret liste";
					strIndentText = "Forøg indrykning";
					strOutdentText = "Formindsk indrykning"; 
					strForegroundColor = "Skriftfarve";
					strBackgroundColor = "Baggrundsfarve";
					strGuidelinesOnOff = "Retningslinier til/fra";
					strToggleBrP = "Skift mellem <p>/<br>";
					strSubscriptText = "Sænket skrift";
					strSuperscriptText = "Hævet skrift";
					strInsertImage = "Indsæt billede";
					strInsertTable = "Indsæt tabel";
					strCreateLink = "Opret hyperlink";
					strHorizontalRow = "Vandret række";
					strStyle = "Typografi";	
					strFont = "Font";	
					strSize = "Størrelse";	
					strNormal = "Normal";	
					strNone = "Ingen";	
					strImageSource = "Billedkilde";	
					strAlternativeText = "Alternativ tekst";	
					strHeight = "Højde";	
					strWidth = "Bredde";
					strAlignment = "Justering";
					strHorizontalSpace = "Vandret afstand";
					strVerticalSpace = "Lodret afstand";
					strBorder = "Ramme";
					strCancel = "Fortryd";
					strApply = "Anvend";
					strLeft = "Venstre";
					strRight = "Højre";
					strSelectAFile = "Vælg fil"; 
					strRootDirectory = "Rodfolder";
					strUploadAFile = "Upload fil";
					strCreateNewFolder = "Opret folder";
					strFileName = "Filnavn";
					strModified = "Ændret";
					strAction = "Handling";
					strDelete = "Slet";
					strRename = "Omdøb";
					strView = "Vis";
					strUpdate = "Opdater";
					strRows = "Rækker";
					strColumns = "Kolonner";
					strTableAttributes = "Tabel atributter";
					strBorderSize = "Rammestørrelse";
					strBorderColor = "Rammefarve";
					strCellPadding = "Celleforing ";
					strCellSpacing = "Celleafstand"; 
					strEditTableProperties = "Rediger tabelegenskaber";
					strEditCellProperties = "Rediger celleegenskaber";
					strInsertColumnRight = "Indsæt kolonne til højre";
					strInsertColumnLeft = "Indsæt kolonne til venstre";
					strInsertRowAbove = "Indsæt række ovenfor";
					strInsertRowBelow = "Indsæt række nedenfor";
					strDeleteRow = "Slet række";
					strDeleteColumn = "Slet kolonne";
					strIncreaseColumnSpan = "Forstør kolonne spænd";
					strDecreaseColumnSpan = "Formindsk kolonne spænd"; 
					strHorizontalAlignment = "Vandret justering";
					break;
				// Greek labels. Below, the menu becomes 180 wide at 7pt in the compact style and
				// 200 at 7pt in classic. The large and default styles keep the base width.
				case LANGUAGE_GREEK:
					strCut = "Αποκοπή";
					strCopy = "Αντιγραφή";
					strPaste = "Επικόλληση"; 
					strPasteFromWord = "Επικόλληση απο το Word";
					strUndo = "Αναίρεση"; 
					strRedo = "Επανάληψη";
					strLeftJustify = "Στοίχιση αριστερά";
					strCenter = "Κέντρο";
					strRightJustify = "Στοίχιση δεξιά";
					strBoldText = "Έντονη γραφή";
					strItalicText = "Πλάγια γραφή";
					strUnderlineText = "Υπογράμμιση";
					strInsertNumberedList = "Αρίθμιση";
					strInsertUnorderedList = "Κουκκίδες";
					strIndentText = "Μείωση εσοχής";
					strOutdentText = "Αύξηση εσοχής"; 
					strForegroundColor = "Χρώμα πρώτου πλάνου";
					strBackgroundColor = "Χρώμα Φόντου";
					strGuidelinesOnOff = "Οδηγίες ανοιχτές/κλειστές";
					strToggleBrP = "Κενή γραμμή";
					strSubscriptText = "Εκθέτης";
					strSuperscriptText = "Δείκτης";
					strInsertImage = "Εισαγωγή Εικόνας";
					strInsertTable = "Εισαγωγή Πίνακα";
					strCreateLink = "Εισαγωγή υπέρ-σύνδεσης";
					strHorizontalRow = "Οριζόντια γραμμή";
					strStyle = "Στύλ";
					strFont = "Γραμματοσειρά";
					strSize = "Μέγεθος";
					strNormal = "Βασικό";
					strNone = "Κανένα";
					strImageSource = "Προέλευση εικόνας";
					strAlternativeText = "Εναλλακτικό κείμενο";
					strHeight = "Ύψος";
					strWidth = "Μήκος";
					strAlignment = "Στοίχιση";
					strHorizontalSpace = "Οριζόντιο διάστημα";
					strVerticalSpace = "Κάθετο διάστημα";
					strBorder = "Περίγραμμα";
					strCancel = "Ακύρωση";
					strApply = "Εφαρμογή";
					strLeft = "Αριστερά";
					strRight = "Δεξιά";
					strSelectAFile = "Επιλέξτε ενα αρχείο";
					strRootDirectory = "Κεντρικός Κατάλογος";
					strUploadAFile = "Ανεβάστε ενα αρχείο";
					strCreateNewFolder = "Δημιουργία Φακέλου";
					strFileName = "Όνομα αρχείου";
					strModified = "Τροποποιήθηκε";
					strAction = "Ενέργεια";
					strDelete = "Διαγραφή";
					strRename = "Μετονομασία";
					strView = "Προβολή";
					strUpdate = "Ενημέρωση";
					strRows = "Γραμμές";
					strColumns = "Στήλες";
					strTableAttributes = "Ιδιότητες Πίνακα";
					strBorderSize = "Μέγεθος Περιγράμματος";
					strBorderColor = "Χρώμα Περιγράμματος";
					strCellPadding = "Μέγεθος Κελιών";
					strCellSpacing = "Διάστημα κελιών"; 
					strEditTableProperties = "Διόρθωση ιδιοτήτων πίνακα";
					strEditCellProperties = "Διόρθωση ιδιοτήτων κελιού";
					strInsertColumnRight = "Εισαγωγή στήλης στα δεξιά";
					strInsertColumnLeft = "Εισαγωγή στήλης στα αριστερά";
					strInsertRowAbove = "Εισαγωγή γραμμής από πάνω";
					strInsertRowBelow = "Εισαγωγή γραμμής από κάτω";
					strDeleteRow = "Διαγραφή Γραμμής";
					strDeleteColumn = "Διαγραφή Στήλης";
					strIncreaseColumnSpan = "Αύξηση έκτασης στηλών";
					strDecreaseColumnSpan = "Μείωση έκτασης στηλών"; 
					strHorizontalAlignment = "Οριζόντια στοίχιση"; 
					break;
				// Portuguese labels. Below, the menu becomes 200 wide at 8pt in the compact and
				// classic styles; the large and default styles keep the base width.
				case LANGUAGE_PORTUGUESE:
					strCut = "Recortar";
					strCopy = "Copiar";	
					strPaste = "Colar";	
					strPasteFromWord = "Colar do MS-Word";
					strUndo = "Desfazer";
					strRedo = "Refazer";
					strLeftJustify = "Alinhar a esquerda";
					strCenter = "Centralizar";
					strRightJustify = "Alinhar a direita";
					strBoldText = "Texto negrito";
					strItalicText = "Texto itálico";
					strUnderlineText = "Sublinhar Texto";
					strInsertNumberedList = "Inserir lista numerada";
					strInsertUnorderedList = "Inserir lista com marcadores";
					strIndentText = "Aumentar recuo do texto";
					strOutdentText = "Diminuir recuo do texto"; 
					strForegroundColor = "Cor da fonte";
					strBackgroundColor = "Cor de fundo";
					strGuidelinesOnOff = "Exibir bordas (on/off)";
					strToggleBrP = "Alternar <p>/<br>";
					strSubscriptText = "Texto subscrito";
					strSuperscriptText = "Texto sobrescrito";
					strInsertImage = "Inserir imagem";
					strInsertTable = "Inserir tabela";
					strCreateLink = "Criar link";
					strHorizontalRow = "Linha horizontal";
					strStyle = "Estilo";	
					strFont = "Fonte";	
					strSize = "Tamanho";	
					strNormal = "Normal";	
					strNone = "Nenhum";	
					strImageSource = "Origem da imagem";	
					strAlternativeText = "Texto alternativo";	
					strHeight = "Altura";	
					strWidth = "Largura";	
					strAlignment = "Alinhamento";
					strHorizontalSpace = "Espaço horizontal";
					strVerticalSpace = "Espaço vertical";	
					strBorder = "Borda";
					strCancel = "Cancelar";
					strApply = "Aplicar";
					strLeft = "Esquerda";
					strRight = "Direita";
					strSelectAFile = "Selecionar arquivo";
					strRootDirectory = "Diretório raiz";
					strUploadAFile = "Carregar Arquivo";
					strCreateNewFolder = "Criar nova pasta";
					strFileName = "Nome do arquivo";
					strModified = "Modificado";
					strAction = "Ação";	
					strDelete = "Apagar";	
					strRename = "Renomear";	
					strView = "Visualizar";	
					strUpdate = "Atualizar";	
					strRows = "Linhas";	
					strColumns = "Colunas";	
					strTableAttributes = "Propriedades da tabela";	
					strBorderSize = "Espessura da borda";	
					strBorderColor = "Cor da borda";	
					strCellPadding = "Preenchimento da célula ";	
					strCellSpacing = "Espaçamento da célula"; 
					strEditTableProperties = "Editar propriedades da tabela";
					strEditCellProperties = "Editar propriedades da célula";
					strInsertColumnRight = "Inserir coluna a direita";
					strInsertColumnLeft = "Inserir coluna a esquerda";
					strInsertRowAbove = "Inserir linha acima";
					strInsertRowBelow = "Inserir linha abaixo";
					strDeleteRow = "Apagar linha";
					strDeleteColumn = "Apagar coluna";
					strIncreaseColumnSpan = "Aumentar largura da coluna";
					strDecreaseColumnSpan = "Diminuir largura da coluna"; 
					strHorizontalAlignment = "Alinhamento horizontal"; 
					break;
				// Turkish labels. This is the first case that also sets strPrint, for 73
				// assignments. This case and the four after it (Icelandic, Persian, Finnish,
				// Azerbaijani) are the only ones that set the print tooltip.
				case LANGUAGE_TURKISH:
					strPrint = "Yazdýr";
					strCut = "Kes";	
					strCopy = "Kopyala";	
					strPaste = "Yapıştır";	
					strPasteFromWord = "WORD'den Yapıştır";
					strUndo = "Geri Al";
					strRedo = "Yinele";
					strLeftJustify = "Sola Hizala";
					strCenter = "Ortala";
					strRightJustify = "Sağa Hizala";
					strBoldText = "Kalın Metin";
					strItalicText = "İtalik Metin";
					strUnderlineText = "Altı Çizgili Metin";
					strInsertNumberedList = "Numaralı Liste Ekle";
					strInsertUnorderedList = "Sırasız Liste Ekle";
					strIndentText = "Girintili Metin";
					strOutdentText = "Çıkıntılı Metin"; 
					strForegroundColor = "Ön Plan Rengi";
					strBackgroundColor = "Arka Plan Rengi";
					strGuidelinesOnOff = "Yönergeler Kapalı/Açık";
					strToggleBrP = "Değiştir <p>/<br>";
					strSubscriptText = "Altsimge Metni";
					strSuperscriptText = "Üstsimge Metni";
					strInsertImage = "Resim Ekle";
					strInsertTable = "Tablo Ekle";
					strCreateLink = "Köprü Yarat";
					strHorizontalRow = "Yatay Satır";
					strStyle = "Biçem";	
					strFont = "Font";	
					strSize = "Boyut";	
					strNormal = "Normal";	
					strNone = "Hiçbiri";	
					strImageSource = "Billedkilde";	
					strAlternativeText = "Öteki Metin";	
					strHeight = "Yükseklik";	
					strWidth = "Genişlik";
					strAlignment = "Hizalama";
					strHorizontalSpace = "Yatay Alan";
					strVerticalSpace = "Dikey Alan";	
					strBorder = "Kenar";
					strCancel = "İptal";
					strApply = "Uygula";
					strLeft = "Sol";
					strRight = "Sağ";
					strSelectAFile = "Dosya Seç";
					strRootDirectory = "Kök Dizin";
					strUploadAFile = "Dosya Yükle";
					strCreateNewFolder = "Yeni Klasör Yarat";
					strFileName = "Dosya Adı";
					strModified = "Değiştirilmiş";
					strAction = "Eylem";	
					strDelete = "Sil";	
					strRename = "Yeniden Adlandır";	
					strView = "Görünüm";	
					strUpdate = "Güncelle";	
					strRows = "Satırlar";	
					strColumns = "Sütunlar";
					strTableAttributes = "Tablo Özellikleri";	
					strBorderSize = "Kenar Boyutu";	
					strBorderColor = "Kenar Rengi";	
					strCellPadding = "Hücre Boşluğu";	
					strCellSpacing = "Hücre Aralığı"; 
					strEditTableProperties = "Tablo Özelliklerini Düzenle";
					strEditCellProperties = "Hücre Özelliklerini Düzenle";
					strInsertColumnRight = "Sağa Sütun Ekle";
					strInsertColumnLeft = "Sola Sütun Ekle";
					strInsertRowAbove = "Üste Satır Ekle";
					strInsertRowBelow = "Alta Satır Ekle";
					strDeleteRow = "Satır Sil";
					strDeleteColumn = "Sütun Sil";
					strIncreaseColumnSpan = "Sütun Yayılmasını Arttır";
					strDecreaseColumnSpan = "Sütun Yayılmasını Azalt"; 
					strHorizontalAlignment = "Yatay Hizalama"; 
					break;
				// Icelandic labels including strPrint. No width test applies below.
				case LANGUAGE_ISLANDIC:
					strPrint = "Prenta";
					strCut = "Klippa";	
					strCopy = "Afrita";	
					strPaste = "Líma";	
					strPasteFromWord = "Líma frá Word";
					strUndo = "Afturkalla aðgerð";
					strRedo = "Endurgera aðgerð";
					strLeftJustify = "Vinstri jöfnun";
					strCenter = "Miðja";
					strRightJustify = "Hægri jöfnun";
					strBoldText = "Feitletra text";
					strItalicText = "Skáletrun texta";
					strUnderlineText = "Undirstrikun texta";
					strInsertNumberedList = "Númeraður listi";
					strInsertUnorderedList = "Listi";
					strIndentText = "Inndráttur";
					strOutdentText = "Útdrakkur"; 
					strForegroundColor = "Forgrunns litur";
					strBackgroundColor = "Bakgrunns litur";
					strGuidelinesOnOff = "Sýna viðmiðunarlínur";
					strToggleBrP = "Breya á milli <p>/<br>";
					strSubscriptText = "Hnéletraður texti";
					strSuperscriptText = "Brjóstletraður texti";
					strInsertImage = "Setja inn mynd";
					strInsertTable = "Setja inn töflu";
					strCreateLink = "Búa til hlekk";
					strHorizontalRow = "Setja inn línu";
					strStyle = "Sniðmót";	
					strFont = "Leturgerð";	
					strSize = "Stærð";	
					strNormal = "Venjuleg";	
					strNone = "Ekkert";	
					strImageSource = "Myndarslóð";	
					strAlternativeText = "Texti til vara";	
					strHeight = "Hæð";	
					strWidth = "Breidd";
					strAlignment = "Jöfnun";
					strHorizontalSpace = "Lárétt bil";
					strVerticalSpace = "Lóðrétt bil";	
					strBorder = "Rammi";
					strCancel = "Hætta við";
					strApply = "Framkvæma";
					strLeft = "Vinstri";
					strRight = "Hægri";
					strSelectAFile = "Veldu skrá";
					strRootDirectory = "Aðalefnisskrá";
					strUploadAFile = "Flytja inn skrá";
					strCreateNewFolder = "Búa til nýja möppu";
					strFileName = "Skráarnafn";
					strModified = "Síðast breytt";
					strAction = "Aðgerð";	
					strDelete = "Eyða";	
					strRename = "Endurskíra";	
					strView = "Skoða";	
					strUpdate = "Framkvæma breytingu";	
					strRows = "Raðir";	
					strColumns = "Dálkar";
					strTableAttributes = "Viðbótarupplýsingar fyrir töflu";	
					strBorderSize = "Ramma stærð";	
					strBorderColor = "Litur á ramma";	
					strCellPadding = "Hólfafylling";	
					strCellSpacing = "Hólfabil"; 
					strEditTableProperties = "Breyta eiginleikum töflu";
					strEditCellProperties = "Breyta eiginleikum hólfs";
					strInsertColumnRight = "Setja inn dálk hægra megin";
					strInsertColumnLeft = "Setja inn dálk vinstra megin";
					strInsertRowAbove = "Setja inn röð fyrir ofan";
					strInsertRowBelow = "Setja inn röð fyrir neðan";
					strDeleteRow = "Eyða röð";
					strDeleteColumn = "Eyða dálki";
					strIncreaseColumnSpan = "Stækka dálk";
					strDecreaseColumnSpan = "Minnka dálk"; 
					strHorizontalAlignment = "Lárétt jöfnun"; 
					break;
				// Persian labels are written right to left. Choosing this language does not set
				// the editing area's direction; only the rightToLeft field does that, further
				// down. strPrint and a few other labels keep English words.
				case LANGUAGE_PERSIAN:
					strPrint = "Print";
					strCut = "بريدن";
					strCopy = "کپی";
					strPaste = "چسباندن";
					strPasteFromWord = "قرار دادن متن از برنامه Microsoft Word";
					strUndo = "بازگشت عمليات";
					strRedo = "تکرار عمليات";
					strLeftJustify = "چپ چين";
					strCenter = "وسط چين";
					strRightJustify = "راست چين";
					strBoldText = "متن برجسته";
					strItalicText = "متن خوابيده";
					strUnderlineText = "متن زيرخط دار";
					strInsertNumberedList = "قرار دادن ليست عددی";
					strInsertUnorderedList = "قرار دادن ليست عادی";
					strIndentText = "متن دندانه دار به سمت داخل";
					strOutdentText = "متن دندانه دار به سمت خارج";
					strForegroundColor = "رنگ متن";
					strBackgroundColor = "رنگ پس زمينه";
					strGuidelinesOnOff = "خطوط راهنما روشن/خاموش";
					strToggleBrP = "تعويض <p>/<br>";
					strSubscriptText = "متن زيزنويس";
					strSuperscriptText = "متن بالانويس";
					strInsertImage = "قرار دادن تصوير";
					strInsertTable = "قرار دادن جدول";
					strCreateLink = "قرار دادن لينک";
					strHorizontalRow = "خط افقی ";
					strStyle = "شيوه(style)";
					strFont = "فونت";
					strSize = "اندازه فونت";
					strNormal = "معمولی";
					strNone = "هيچکدام";
					strImageSource = "محل اصلی تصوير";
					strAlternativeText = "متن تناوبی(Alternative)";
					strHeight = "ارتفاع";
					strWidth = "عرض";
					strAlignment = "تراز";
					strHorizontalSpace = "فاصله افقی";
					strVerticalSpace = "فاصله عمودی";
					strBorder = "خط مرزی";
					strCancel = "لغو کردن";
					strApply = "اعمال کردن";
					strLeft = "چپ";
					strRight = "راست";
					strSelectAFile = "يک فايل را انتخاب کنيد";
					strRootDirectory = "دايرکتوری ريشه";
					strUploadAFile = "ارسال يک فايل";
					strCreateNewFolder = "ايجاد يک پوشه(folder)جديد";
					strFileName = "نام فايل";
					strModified = "تغيير داده شد";
					strAction = "عمليات";
					strDelete = "حذف";
					strRename = "تغيير نام";
					strView = "نما(view)";
					strUpdate = "بهنگام درآوردن";
					strRows = "سطرها";
					strColumns = "ستون ها";
					strTableAttributes = "ويژگی های جدول";
					strBorderSize = "اندازه خطوط مرزی";
					strBorderColor = "رنگ خطوط مرزی";
					strCellPadding = "Cell padding";
					strCellSpacing = "Cell spacing";
					strEditTableProperties = "ويرايش خصوصيات جدول";
					strEditCellProperties = "ويرايش خصوصيات سلول";
					strInsertColumnRight = "قرار دادن يک ستون در سمت راست";
					strInsertColumnLeft = "قرار دادن يک ستون در سمت چپ";
					strInsertRowAbove = "قرار دادن يک سطر در بالا";
					strInsertRowBelow = "قرار دادن يک سطر در پايين";
					strDeleteRow = "حذف سطر";
					strDeleteColumn = "حذف ستون";
					strIncreaseColumnSpan = "اقزايش column span";
					strDecreaseColumnSpan = "کاهش column span";
					strHorizontalAlignment = "تراز افقی";
					break;
				
				// Finnish labels including strPrint. Below, the menu becomes 200 wide at 8pt in
				// the compact and classic styles.
				case LANGUAGE_FINNISH:
					strPrint = "Tulosta";
					strCut = "Leikkaa";	
					strCopy = "Kopioi";	
					strPaste = "Liitä";	
					strPasteFromWord = "Liitä Word:stä (Microsoft)";
					strUndo = "Kumoa";
					strRedo = "Tee uudelleen";
					strLeftJustify = "Tasaa vasemmalle";
					strCenter = "Keskitä";
					strRightJustify = "Tasaa oikealle";
					strBoldText = "Lihavoi";
					strItalicText = "Kursivoi";
					strUnderlineText = "Alleviivaaa";
					strInsertNumberedList = "Numerointi";
					strInsertUnorderedList = "Lisää luettelo";
					strIndentText = "Kasvata sisennystä";
					strOutdentText = "Pienennä sisennystä"; 
					strForegroundColor = "Fontin väri";
					strBackgroundColor = "Taustaväri";
					strGuidelinesOnOff = "Apuviivat päälle/pois";
					strToggleBrP = "Vaihda tila <p>/<br>";
					strSubscriptText = "Alaindeksi";
					strSuperscriptText = "Yläindeksi";
					strInsertImage = "Lisää kuva";
					strInsertTable = "Lisää taulukko";
					strCreateLink = "Luo linkki";
					strHorizontalRow = "Vaakasuora rivi";
					strStyle = "Tyyli";	
					strFont = "Fontti";	
					strSize = "Koko";	
					strNormal = "Normaali";	
					strNone = "Ei mitään";	
					strImageSource = "Kuvan lähde";	
					strAlternativeText = "Vaihtoehtoinen teksti";	
					strHeight = "Korkeus";	
					strWidth = "Leveys";
					strAlignment = "Kohdistus";
					strHorizontalSpace = "Vaakasuora väli";
					strVerticalSpace = "Pystysuora väli";	
					strBorder = "Reuna";
					strCancel = "Peruuta";
					strApply = "Hyväksy";
					strLeft = "Vasen";
					strRight = "Oikea";
					strSelectAFile = "Valitse tiedosto";
					strRootDirectory = "Juurihakemisto";
					strUploadAFile = "Lataa tiedosto";
					strCreateNewFolder = "Lisää uusi kansio";
					strFileName = "Tiedoston nimi";
					strModified = "Muokattu";
					strAction = "Toiminto";	
					strDelete = "Poista";	
					strRename = "Nimeä uudelleen";	
					strView = "Katso";	
					strUpdate = "Päivitä";	
					strRows = "Rivit";	
					strColumns = "Sarakkeet";
					strTableAttributes = "Taulukon tiedot";	
					strBorderSize = "Reunan koko";	
					strBorderColor = "Reunan väri";	
					strCellPadding = "Solujen sisennys";	
					strCellSpacing = "Solujen väli"; 
					strEditTableProperties = "Muokkaa taulun ominaisuuksia";
					strEditCellProperties = "Muokkaa solun ominaisuuksia";
					strInsertColumnRight = "Lisää sarake oikealle";
					strInsertColumnLeft = "Lisää sarake vasemmalle";
					strInsertRowAbove = "Lisää rivi ennen";
					strInsertRowBelow = "Lisää rivi jälkeen";
					strDeleteRow = "Poista rivi";
					strDeleteColumn = "Poista sarake";
					strIncreaseColumnSpan = "Suurenna sarakkeen kokoa";
					strDecreaseColumnSpan = "Pienennä sarakkeen kokoa"; 
					strHorizontalAlignment = "Vaakasuora kohdistus"; 
					break;
				// Azerbaijani labels. Most carry leading and trailing spaces, which show verbatim
				// in tooltips, menu rows and button captions. Below, the menu becomes 200 wide at
				// 7pt in the compact and classic styles and 240 in the large style.
				case LANGUAGE_AZERBAIJANI:
					strPrint = " Printerdən çap et ";
					strCut = " Kəs";
					strCopy = " Kopyala";
					strPaste = " Yapışdır";
					strPasteFromWord = " Word(Microsoft) programından yapışdır ";
					strUndo = " Geri al ";
					strRedo = " Təkrarla ";
					strLeftJustify = " Sola yasla ";
					strCenter = " Ortaya yasla ";
					strRightJustify = " Sağa yasla ";
					strBoldText = " Qalın mətn ";
					strItalicText = " Kursiv mətn ";
					strUnderlineText = " Altıxətli mətn ";
					strInsertNumberedList = " Nömrəli siyahı əlavə et ";
					strInsertUnorderedList = " Sıralı olmayan siyahı əlavə et ";
					strIndentText = " Abzasli mətn ";
					strOutdentText = " Normal mətn "; 
					strForegroundColor = " Mətn rəngi ";
					strBackgroundColor = " Arxa fon rəngi ";
					strGuidelinesOnOff = " Bələdçi xətləri göstər/göstərmə";
					strToggleBrP = "<p>/<br> dəyişdir ";
					strSubscriptText = " Üst mətn ";
					strSuperscriptText = " Alt mətn ";
					strInsertImage = " Rəsm əlavə et ";
					strInsertTable = " Cədvəl əlavə et ";
					strCreateLink = " Keçid düzəld ";
					strHorizontalRow = " Üfüqi sətir ";
					strStyle = "Stil";	
					strFont = "Font";	
					strSize = " Böyüklük ";	
					strNormal = "Normal";	
					strNone = " Heç biri ";	
					strImageSource = " Rəsm qaynağı ";	
					strAlternativeText = " Rəsm altı mətn ";	
					strHeight = " Hündürlük ";	
					strWidth = " Genişlik ";
					strAlignment = " Tarazlaşdırma ";
					strHorizontalSpace = " Üfüqi aralıq ";
					strVerticalSpace = " Şaquli aralıq ";
					strBorder = " Kənarlar ";
					strCancel = " Ləğv et ";
					strApply = " Tətbiq et ";
					strLeft = " Sol ";
					strRight = " Sağ ";
					strSelectAFile = " Fayl seç ";
					strRootDirectory = " Kök qovluq ";
					strUploadAFile = " Bir fayl yüklə ";
					strCreateNewFolder = " Yeni qovluq aç ";
					strFileName = " Fayl adı ";
					strModified = " Dəyişdirilmiş ";
					strAction = " Hərəkət ";	
					strDelete = " Sil ";	
					strRename = " Adını dəyişdir ";	
					strView = " Göstər ";	
					strUpdate = " Yenilə ";	
					strRows = " Sətirlər ";	
					strColumns = " Sütunlar ";
					strTableAttributes = " Cədvəl xüsusiyyətləri ";	
					strBorderSize = " Kənar böyüklüyü ";	
					strBorderColor = " Kənar rəngi ";	
					strCellPadding = " Hücrə əlavəsi ";	
					strCellSpacing = " Hücrə arası məsafə "; 
					strEditTableProperties = " Cədvəl xüsusiyyətlərini redaktə et ";
					strEditCellProperties = " Hücrənin xüsusiyyətləini redaktə et ";
					strInsertColumnRight = " Sağa sütun əlavə et ";
					strInsertColumnLeft = " Sola sütun əlavə et ";
					strInsertRowAbove = " Yuxarı sətr əlavə et ";
					strInsertRowBelow = " Aşağı sətr əlavə et ";
					strDeleteRow = " Sətr sil ";
					strDeleteColumn = " Sütun sil ";
					strIncreaseColumnSpan = " Sütun arası boşluğu artır ";
					strDecreaseColumnSpan = " Sütun arası boşluğu azalt "; 
					strHorizontalAlignment = ""; 
					break;
			}

			// Sets the layout fields that the later menu and dialog strings read: table-menu and
			// dialog styles, dialog sizes, header-row and separator heights, and palette
			// dimensions. Each case sets a base table-menu width and font, then per-language tests
			// replace them for longer labels. The tests are independent ifs, so if two matched,
			// the later one would win.
			switch (designstyle) 
			{
				// Compact style: 300-wide dialogs at font size 2 with cellpadding 1, 20-high
				// header rows with 18-high separators, a 170-wide table menu, and 12px palette
				// cells.
				case DESIGN_STYLE_CONTEMPORARY_SMALL: 
					TableBackcolor = "white";
					// ColorTranslator.ToHtml turns this non-named color into a #RRGGBB string. For
					// (222, 219, 214) that is #DEDBD6, because 222, 219 and 214 are DE, DB and D6
					// in hex. TableCol1Style then uses it for both fill and border.
					TableCol1Color = System.Drawing.ColorTranslator.ToHtml(Color.FromArgb(222, 219, 214));	
					TableStyle = "BORDER-LEFT: black 1px solid; BORDER-RIGHT: black 1px solid; BORDER-TOP: black 1px solid; BORDER-BOTTOM: black 1px solid;";
					// The icon column gets borders in its own fill color on the left, top and
					// bottom and a zero right border; TableCol2Style gives the label column a zero
					// left border. The two cells of a menu row therefore meet without a visible
					// line.
					TableCol1Style = "BACKGROUND-COLOR: " + TableCol1Color + "; BORDER-LEFT: " + TableCol1Color + " 1px solid; BORDER-RIGHT: white 0px solid; BORDER-TOP: " +  TableCol1Color + " 1px solid; BORDER-BOTTOM: " +  TableCol1Color + " 1px solid;";	
					TableCol2Style = "BORDER-LEFT: white 0px solid; BORDER-RIGHT: white 1px solid; BORDER-TOP: white 1px solid; BORDER-BOTTOM: white 1px solid;";	
			
					// DialogWidth feeds both the hidden dialog DIV's width and its inner table's
					// width attribute. DialogFontsize is a FONT size value (1 to 7 scale), not
					// points.
					DialogWidth = "300";
					DialogFontsize = "2";
					DialogCellpadding = "1"; 
					DialogTitleFontColor = "black";
					// In the contemporary styles, the dialog title bar takes the control's
					// BackColor. DialogBackColor2 colors the dialog body.
					DialogBackColor = BackColor;
					DialogBackColor2 = Color.White;
					DialogStyle = "BORDER: black 1px solid;";

					// Both values are strings. TableMenuWidth goes into each label cell's width
					// attribute; TableMenuHeight is not read in this method.
					TableMenuHeight = "253";
					TableMenuWidth = "170";
						
					// HeaderRowHeight sets the second toolbar row's height and, with
					// SeparatorHeight, is passed to every AddSeparator call. TabBorderWidth,
					// ColorTableWidth and ColorTableHeight are not read in this method.
					HeaderRowHeight = 20;
					SeparatorHeight = 18;
					TabBorderWidth = "1";

					ColorTableWidth = "208";
					ColorTableHeight = "291";
					// ColorTableCellSize carries its unit and is written as both height and width
					// of every palette swatch.
					ColorTableCellSize = "12px";

					// Base 8pt font for the table-menu labels; the tests below may lower it to 7.
					TableMenuTableFontsize = "8";

					// Worked example: compact style with Russian ends with TableMenuWidth "220"
					// and font "7". Each label cell then renders width='220' and font:7pt tahoma.
					if (language == LANGUAGE_RUSSIAN)
					{
						TableMenuWidth = "220";
						TableMenuTableFontsize = "7";
					}

					// Spanish only widens the menu; the font stays at the base 8pt.
					if (language == LANGUAGE_SPANISH)
					{
						TableMenuWidth = "200";
					}

					if (language == LANGUAGE_POLISH)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "7";
					}
			
					if (language == LANGUAGE_GERMAN)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "7";
					}

					// The Italian test, and the French, Portuguese, Persian and Finnish tests,
					// re-assign the 8pt base value, so in effect only the width changes.
					if (language ==  LANGUAGE_ITALIAN)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "8";
					}

					// Greek gets 180 here but 200 in the classic style.
					if (language ==  LANGUAGE_GREEK)
					{
						TableMenuWidth = "180";
						TableMenuTableFontsize = "7";
					}

					if (language == LANGUAGE_FRENCH)
					{
						TableMenuWidth = "220";
						TableMenuTableFontsize = "8";
					}

					if (language ==  LANGUAGE_PORTUGUESE)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "8";
					}

					if (language ==  LANGUAGE_PERSIAN)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "8";
					}

					if (language ==  LANGUAGE_FINNISH)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "8";
					}
						
					if (language ==  LANGUAGE_AZERBAIJANI)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "7";
					}
					break;


				// Large style: same colors and borders as compact, with 400-wide dialogs at font
				// size 3 and cellpadding 2, 26-high header rows, a 210-wide menu, and 18px palette
				// cells.
				case DESIGN_STYLE_CONTEMPORARY_BIG: 
					TableBackcolor = "white";
					// Same #DEDBD6 icon-column color as the compact style; the three style strings
					// below are identical to the compact ones.
					TableCol1Color = System.Drawing.ColorTranslator.ToHtml(Color.FromArgb(222, 219, 214));	
					TableStyle = "BORDER-LEFT: black 1px solid; BORDER-RIGHT: black 1px solid; BORDER-TOP: black 1px solid; BORDER-BOTTOM: black 1px solid;";
					TableCol1Style = "BACKGROUND-COLOR: " + TableCol1Color + "; BORDER-LEFT: " + TableCol1Color + " 1px solid; BORDER-RIGHT: white 0px solid; BORDER-TOP: " + TableCol1Color + " 1px solid; BORDER-BOTTOM: " + TableCol1Color + " 1px solid;";	
					TableCol2Style = "BORDER-LEFT: white 0px solid; BORDER-RIGHT: white 1px solid; BORDER-TOP: white 1px solid; BORDER-BOTTOM: white 1px solid;";	

					DialogWidth = "400";
					DialogFontsize = "3";
					DialogCellpadding = "2";
					DialogTitleFontColor = "black";
					DialogBackColor = BackColor;
					DialogBackColor2 = Color.White;
					DialogStyle = "BORDER: black 1px solid;";

					TableMenuHeight = "308";	
					TableMenuWidth = "210";	

					HeaderRowHeight = 26;
					SeparatorHeight = 20;
					TabBorderWidth = "1";

					ColorTableWidth = "277";
					ColorTableHeight = "375";
					ColorTableCellSize = "18px";

					// In this style only Russian, German, Polish and Azerbaijani get a wider menu,
					// and none of them lowers the 8pt font.
					TableMenuTableFontsize = "8";
								
					if (language == LANGUAGE_RUSSIAN)
					{
						TableMenuWidth = "250";
					}

					if (language ==  LANGUAGE_GERMAN)
					{
						TableMenuWidth = "240";	
					}

					if (language ==  LANGUAGE_POLISH)
					{
						TableMenuWidth = "240";		
					}

					if (language ==  LANGUAGE_AZERBAIJANI)
					{
						TableMenuWidth = "240";		
					}

					break;

				// Classic style: a gray 3-D look built from system color keywords, a fixed dark
				// title bar with white title text, inset/outset dialog borders, and a 170-wide
				// menu. TableCol1Color is not assigned here and keeps its previous value, but none
				// of this case's style strings read it.
				case DESIGN_STYLE_CLASSIC: 
					TableBackcolor = "rgb(214,211,206)"; 
					TableStyle = "BORDER-LEFT: buttonhighlight 1px solid; BORDER-RIGHT: buttonshadow 2px solid; BORDER-TOP: buttonhighlight 1px solid; BORDER-BOTTOM: buttonshadow 1px solid;";
					TableCol1Style = "BORDER-LEFT: threedface 1px solid; BORDER-RIGHT: threedface 0px solid; BORDER-TOP: threedface 1px solid; BORDER-BOTTOM: threedface 1px solid;";
					TableCol2Style = "BORDER-LEFT: threedface 0px solid; BORDER-RIGHT: threedface 1px solid; BORDER-TOP: threedface 1px solid; BORDER-BOTTOM: threedface 1px solid;";

					DialogWidth = "300";
					DialogFontsize = "3";
					DialogCellpadding = "2";
					DialogTitleFontColor = "white";
					// Unlike the contemporary styles, the title bar color here is fixed rather
					// than taken from BackColor. The dialog body uses the same gray as
					// TableBackcolor, rgb(214,211,206).
					DialogBackColor = Color.FromArgb(16, 44, 115);
					DialogBackColor2 = Color.FromArgb(214, 211, 206);
					DialogStyle = "BORDER-RIGHT: 1px outset; BORDER-TOP: 1px inset; BORDER-LEFT: 1px inset; BORDER-BOTTOM: 1px outset";

					TableMenuHeight = "270";
					TableMenuWidth = "170";
						
					HeaderRowHeight = 24;
					SeparatorHeight = 20;
					// TabBorderWidth is "0" only in this style; the others use "1".
					TabBorderWidth = "0";

					ColorTableWidth = "208";
					ColorTableHeight = "291";
					ColorTableCellSize = "12px";

					// The classic language tests match the compact ones except Russian (230
					// instead of 220) and Greek (200 instead of 180).
					TableMenuTableFontsize = "8";

                    if (language == LANGUAGE_RUSSIAN)
					{
						TableMenuWidth = "230";
						TableMenuTableFontsize = "7";
					}
		
					if (language == LANGUAGE_SPANISH)
					{
						TableMenuWidth = "200";
					}

					if (language ==  LANGUAGE_POLISH)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "7";
					}

					if (language == LANGUAGE_GERMAN)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "7";
					}
			
					if (language == LANGUAGE_ITALIAN)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "8";
					}

					if (language == LANGUAGE_GREEK)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "7";
					}

					if (language == LANGUAGE_FRENCH)
					{
						TableMenuWidth = "220";
						TableMenuTableFontsize = "8";
					}

					if (language == LANGUAGE_PORTUGUESE)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "8";
					}

					if (language == LANGUAGE_PERSIAN)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "8";
					}

					if (language == LANGUAGE_FINNISH)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "8";
					}
						
					if (language == LANGUAGE_AZERBAIJANI)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "7";
					}
					break;

				// Any other designstyle value lands here: the compact look with a 262-high menu.
				// Only Russian, Spanish, Polish, German and Italian get overrides; every other
				// language keeps 170 at 8pt.
				default: 
					TableBackcolor = "white";
					TableCol1Color = System.Drawing.ColorTranslator.ToHtml(Color.FromArgb(222, 219, 214));	
					TableStyle = "BORDER-LEFT: black 1px solid; BORDER-RIGHT: black 1px solid; BORDER-TOP: black 1px solid; BORDER-BOTTOM: black 1px solid;";
					TableCol1Style = "BACKGROUND-COLOR: " + TableCol1Color + "; BORDER-LEFT: " + TableCol1Color + " 1px solid; BORDER-RIGHT: white 0px solid; BORDER-TOP: " + TableCol1Color + " 1px solid; BORDER-BOTTOM: " + TableCol1Color + " 1px solid;";	
					TableCol2Style = "BORDER-LEFT: white 0px solid; BORDER-RIGHT: white 1px solid; BORDER-TOP: white 1px solid; BORDER-BOTTOM: white 1px solid;";	

					DialogWidth = "300";
					DialogFontsize = "2";
					DialogCellpadding = "1";
					DialogTitleFontColor = "black";
					DialogBackColor = BackColor;
					DialogBackColor2 = Color.White;
					DialogStyle = "BORDER: black 1px solid;";

					TableMenuHeight = "262";
					TableMenuWidth = "170";
								
					HeaderRowHeight = 20;
					SeparatorHeight = 18;
					TabBorderWidth = "1";

					ColorTableWidth = "208";
					ColorTableHeight = "291";
					ColorTableCellSize = "12px";

					TableMenuTableFontsize = "8";

					if (language == LANGUAGE_RUSSIAN)
					{
						TableMenuWidth = "220";
						TableMenuTableFontsize = "7";
					}
		
					if (language == LANGUAGE_SPANISH)
					{
						TableMenuWidth = "200";		
					}

					if (language == LANGUAGE_POLISH)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "7";
					}

					if (language == LANGUAGE_GERMAN)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "7";
					}
			
					if (language ==  LANGUAGE_ITALIAN)
					{
						TableMenuWidth = "200";
						TableMenuTableFontsize = "8";
					}
					break;

			}


			// The outer layout table is emptied first, so a rebuild does not stack old rows.
			// BackColor is used for both background and the 4px border, so the frame matches the
			// fill.
			mainTable.Rows.Clear();	
			mainTable.Width = Width; 
			mainTable.CellSpacing = 1; 
			mainTable.CellPadding = 1; 
			mainTable.BorderWidth = 4; 
			mainTable.BackColor = BackColor; 
			mainTable.BorderColor = BackColor;
			// Id pattern used for all outer elements: this control's ClientID plus a fixed suffix,
			// which keeps two editors on one page apart.
			mainTable.ID = this.ClientID.ToString() + "mainTable";

				
			//First Row
			TableRow mainrow1 = new TableRow(); 
			// Row 1 holds both toolbar tables in a single cell, stacked one above the other.
			TableCell maincell1 = new TableCell(); 

			//Header
			editorTable.ID = this.ClientID.ToString() + "editorTable";
			// editorTable carries headerRow1, the first toolbar row. The row is attached now and
			// filled with button cells further down; this works because the table holds the same
			// row object that later receives the cells.
			editorTable.CellPadding = 0;
			editorTable.CellSpacing = 2; 
			editorTable.BorderWidth = 0; 
			editorTable.Rows.Clear();
			editorTable.Rows.Add(headerRow1);
			maincell1.Controls.Add(editorTable); 
			
			//Header 2
			editorTable2.CellPadding = 0;
			// editorTable2 holds headerRow2: the style, font and size lists, then sub/superscript,
			// image, table, link and rule buttons. Unlike editorTable it gets no ID. Its row
			// height comes from the design style's HeaderRowHeight.
			editorTable2.CellSpacing = 2; 
			editorTable2.BorderWidth = 0; 
			headerRow2.Height = HeaderRowHeight;
			editorTable2.Rows.Clear();
			editorTable2.Rows.Add(headerRow2);
			maincell1.Controls.Add(editorTable2); 
			
			mainrow1.Cells.Add(maincell1);
			mainTable.Rows.Add(mainrow1);

			//Second Row
			TableRow mainrow2 = new TableRow();
			// Row 2 is the editing area: one cell spanning two columns that holds EditorDIV.
			TableCell maincell2 = new TableCell();
			
			//Editor
			maincell2.ColumnSpan = 2;
			maincell2.Controls.Add(EditorDIV)	;
			mainrow2.Cells.Add(maincell2);
			mainTable.Rows.Add(mainrow2);

			//Third Row
			TableRow mainrow3 = new TableRow();
			// Row 3 starts empty. The mode-tab literal is added to maincell3 near the end of the
			// method, once its HTML is built.
			TableCell maincell3 = new TableCell();
			mainrow3.Cells.Add(maincell3);
			mainTable.Rows.Add(mainrow3);

			// The outer table becomes the first child. The menus, dialogs and helper div appended
			// later follow it in render order.
			this.Controls.Add(mainTable);

			//EDITOR
			EditorDIV.ID = "EDITOR";
	
			// EditorDIV's ID is set just above, before any script below reads EditorDIV.ClientID.
			// Every handler and dialog id therefore uses the final id, derived from this control's
			// client ID because the control is a naming container. A disabled control renders
			// contentEditable=false, so nothing can be typed, but the toolbar markup is still
			// produced.
			if (Enabled)
				EditorDIV.Attributes["contentEditable"] = "true";
			else
				EditorDIV.Attributes["contentEditable"] = "false";

			// Text direction comes only from the rightToLeft field; the language choice has no
			// effect on it.
			if (rightToLeft)
				EditorDIV.Attributes["dir"] = ("rtl").ToString();

			
			// Height is the control's Unit, rendered with its unit (for example 300px), so the
			// editing area takes the control's height and the full width. Both overflows are auto,
			// so scrollbars appear only when content exceeds the box. The scrollbar face color is
			// BackColor converted to an HTML color string.
			EditorDIV.Attributes["style"]="padding: 5px; HEIGHT: " + Height +
							"; WIDTH: 100%; OVERFLOW-Y: auto; OVERFLOW-X: auto;" + 
							"BACKGROUND-COLOR: white; BORDER-WIDTH: 2px; BORDER-STYLE: inset; SCROLLBAR-FACE-COLOR: " + 
							System.Drawing.ColorTranslator.ToHtml(BackColor) + ";'";
	
			// The content-changed hook is wired only when CallContentChangedFunction is set. The
			// page must then define a global EWE_ContentChanged function, or each keypress raises
			// a script error.
			if (CallContentChangedFunction)
				EditorDIV.Attributes.Add("onkeypress", "EWE_ContentChanged();");

			// Keydown first makes this DIV the active editor. Enter (keyCode 13) is intercepted
			// when the per-instance ParagraphOn flag is false or HTML mode is on:
			// event.returnValue = false cancels the default and InsertBR inserts a break. With
			// paragraphs on in normal mode, Enter reaches the browser. Flag names are built from
			// EditorDIV.ClientID and this.ClientID and must match the names the client script
			// declares.
			EditorDIV.Attributes.Add("onkeydown", ";setActiveEditor('" + EditorDIV.ClientID + "'); if ((window.event.keyCode == 13)&&(!" + EditorDIV.ClientID  + "ParagraphOn || " + this.ClientID.ToString() + "isHTMLMode)) {event.returnValue = false;InsertBR();};");
			// Context-menu handling is enabled while the pointer is over the editing area and
			// disabled when it leaves.
			EditorDIV.Attributes.Add("onmouseover", "enableContext()");
			EditorDIV.Attributes.Add("onmouseout", "disableContext()");
			// Undo snapshots are taken at word and line ends. A space (32) or Enter (13) calls
			// saveCurrentState only if the previous key was not also one of these, tracked by the
			// per-instance lastactionspace flag. Typing a, space, b, space, space saves after the
			// first space, resets on b, saves after the second space and skips the third.
			EditorDIV.Attributes.Add("onkeyup", "if ((window.event.keyCode == 32)||(window.event.keyCode == 13)){if (!" + this.ClientID.ToString() + "lastactionspace) {" +  EditorDIV.ClientID + "saveCurrentState();" + this.ClientID.ToString() + "lastactionspace=true;}}else{" + this.ClientID.ToString() + "lastactionspace=false;};");
			// Initial content comes from GetHTMLValueSession and is set as the DIV's raw inner
			// HTML.
			EditorDIV.InnerHtml = GetHTMLValueSession();

			//Print
			printButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');printHTML();" + EditorDIV.ClientID + "saveCurrentState()",strPrint, printImage, "printButton"));
			// Toolbar pattern: CreateCommandButton receives the click script, tooltip label, image
			// and button id, and AddCellAttributes wraps the button in a cell kept in a field.
			// Each script calls setActiveEditor with this DIV's id so a page with several editors
			// acts on the right one, then runs the command, then records an undo step. The print
			// tooltip is strPrint, which only some language cases set.
			headerRow1.Cells.Add(printButtonCell);
			printSeparatorCell = AddSeparator(HeaderRowHeight,SeparatorHeight);
			headerRow1.Cells.Add(printSeparatorCell);
			// Each show flag is applied by assigning the public property from its field after the
			// group's cells exist. A setter that reads those cell fields therefore finds the cells
			// just built.
			ShowPrintButton = showPrintButton;

			//Cut
			cutButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('Cut');" + EditorDIV.ClientID + "saveCurrentState()",strCut, cutButtonImage, "cutButton"));
			// Cut, Copy and Paste pass their command names to cmdExec and share one separator with
			// the Word paste button.
			headerRow1.Cells.Add(cutButtonCell);

			//Copy
			copyButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('Copy');" + EditorDIV.ClientID + "saveCurrentState()",strCopy, copyImage, "copyButton"));
			headerRow1.Cells.Add(copyButtonCell);
				
			//Paste
			pasteButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('Paste');" + EditorDIV.ClientID + "saveCurrentState()",strPaste, pasteImage, "pasteButton"));
			headerRow1.Cells.Add(pasteButtonCell);

			//WordPaste
			wordpasteButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('WordPaste');" + EditorDIV.ClientID + "saveCurrentState()",strPasteFromWord, wordpasteImage, "wordpasteButton"));
			// The Word paste button passes 'WordPaste' to cmdExec, the same path the browser
			// commands take.
			headerRow1.Cells.Add(wordpasteButtonCell);

			cutcopypasteSeparatorCell = AddSeparator(HeaderRowHeight,SeparatorHeight);
			headerRow1.Cells.Add(cutcopypasteSeparatorCell);
			// This group has two flags: ShowCutCopyPasteButtons covers cut, copy and paste, and
			// ShowWordPasteButton covers the Word button. Both are assigned after the shared
			// separator exists.
			ShowCutCopyPasteButtons = showCutCopyPasteButtons;
			ShowWordPasteButton = showWordPasteButton;
			
			//Undo
			undoButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');" + EditorDIV.ClientID + "goHistory(-1)",strUndo, undoImage, "undoButton"));
			// Undo and Redo step the per-instance history by -1 and +1. They save no snapshot
			// themselves, so moving through history adds no entries.
			headerRow1.Cells.Add(undoButtonCell);
			
			//Redo
			redoButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');" + EditorDIV.ClientID + "goHistory(1)",strRedo, redoImage, "redoButton"));
			headerRow1.Cells.Add(redoButtonCell);

			undoredoSeparatorCell = AddSeparator(HeaderRowHeight,SeparatorHeight);
			headerRow1.Cells.Add(undoredoSeparatorCell);
			// ShowUndoRedoButtons is assigned after undoredoSeparatorCell exists, like the groups
			// before it.
			ShowUndoRedoButtons = showUndoRedoButtons;

			//Left Align
			leftalignButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('JustifyLeft');" + EditorDIV.ClientID + "saveCurrentState()",strLeftJustify, leftImage, "leftAlignButton"));
			// The three alignment buttons have no separator of their own. The next separator
			// follows Underline, and ShowJustifyButtons is assigned before that separator is
			// created.
			headerRow1.Cells.Add(leftalignButtonCell);
 
			//Center Align
			centeralignButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('JustifyCenter');" + EditorDIV.ClientID + "saveCurrentState()",strCenter, centerImage, "centerButton"));
			headerRow1.Cells.Add(centeralignButtonCell);

			//Right Align
			rightalignButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('JustifyRight');" + EditorDIV.ClientID + "saveCurrentState()",strRightJustify, rightImage, "rightAlignButton"));
			headerRow1.Cells.Add(rightalignButtonCell);

			ShowJustifyButtons = showJustifyButtons;

			//Bold
			boldButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('Bold');" + EditorDIV.ClientID + "saveCurrentState()", strBoldText, boldImage, "boldButton"));
			// Bold, Italic and Underline end with fontdecorationjustifySeparatorCell, the
			// separator that also closes the alignment group.
			headerRow1.Cells.Add(boldButtonCell);

			//Italic
			italicButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('Italic');" + EditorDIV.ClientID + "saveCurrentState()", strItalicText, italicImage, "italicButton"));
			headerRow1.Cells.Add(italicButtonCell);

			//Underline
			underlineButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('Underline');" + EditorDIV.ClientID + "saveCurrentState()", strUnderlineText, underlineImage, "underlineButton"));
			headerRow1.Cells.Add(underlineButtonCell);

			fontdecorationjustifySeparatorCell = AddSeparator(HeaderRowHeight,SeparatorHeight);
			headerRow1.Cells.Add(fontdecorationjustifySeparatorCell);
			ShowFontDecorationButtons = showFontDecorationButtons;

			//Numbered List
			numlistButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('InsertOrderedList');" + EditorDIV.ClientID + "saveCurrentState()", strInsertNumberedList, numListImage, "numlistButton"));
			// The ordered and unordered list buttons have no separator of their own.
			// ShowInsertListButtons is assigned before insertlistindentoutdentSeparatorCell is
			// created.
			headerRow1.Cells.Add(numlistButtonCell);

			//Bulleted List
			bulletlistButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('InsertUnorderedList');" + EditorDIV.ClientID + "saveCurrentState()", strInsertUnorderedList, bulletListImage, "bulletlistButton"));
			headerRow1.Cells.Add(bulletlistButtonCell);

			ShowInsertListButtons = showInsertListButtons;

			//Indent
			indentButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('Indent');" + EditorDIV.ClientID + "saveCurrentState()", strIndentText, indentImage, "indentButton"));
			// Indent and Outdent share insertlistindentoutdentSeparatorCell with the list buttons;
			// ShowIndentOutdentButtons is assigned after it exists.
			headerRow1.Cells.Add(indentButtonCell);
			 
			//Deindent
			deindentButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('Outdent');" + EditorDIV.ClientID + "saveCurrentState()", strOutdentText, deindentImage, "deindentButton"));
			headerRow1.Cells.Add(deindentButtonCell);

			insertlistindentoutdentSeparatorCell = AddSeparator(HeaderRowHeight,SeparatorHeight);
			headerRow1.Cells.Add(insertlistindentoutdentSeparatorCell);
			ShowIndentOutdentButtons = showIndentOutdentButtons;

			//Foreground Color
			textColorButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');" + this.ClientID.ToString() + "Color('Foreground');", strForegroundColor, textColorButtonImage, "ForegroundBtn"));
			// The color buttons call a per-instance Color function named from this.ClientID,
			// passing 'Foreground' or 'Background'. Neither saves a snapshot when clicked.
			headerRow1.Cells.Add(textColorButtonCell);

			//Background Color
			backColorButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');" + this.ClientID.ToString() + "Color('Background');", strBackgroundColor, backColorButtonImage, "BackgroundBtn"));
			headerRow1.Cells.Add(backColorButtonCell);

			colorSeparatorCell = AddSeparator(HeaderRowHeight,SeparatorHeight);
			headerRow1.Cells.Add(colorSeparatorCell);
			ShowColorButtons = showColorButtons;

			//Guidelines
			guidelinesButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');toggleGuidelines()", strGuidelinesOnOff, guidelinesButtonImage, "GuidelinesBtn"));
			// toggleGuidelines takes no id argument, so the preceding setActiveEditor call is the
			// only per-editor information in this script.
			headerRow1.Cells.Add(guidelinesButtonCell);
			ShowGuidelinesButton = showGuidelinesButton;

			//P or BR
			if(ParagraphOn)
				paragraphbreakButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');" + EditorDIV.ClientID + "toggleParagraphBreak()", strToggleBrP, paragraphButtonImage, "ParagraphBreakBtn"));
			else
				paragraphbreakButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');" + EditorDIV.ClientID + "toggleParagraphBreak()", strToggleBrP, breakButtonImage, "ParagraphBreakBtn"));
	
			// The button's initial image reflects ParagraphOn at render time: paragraphButtonImage
			// when paragraphs are on, breakButtonImage otherwise. Both variants run the same
			// per-instance toggleParagraphBreak. This is the last cell of the first toolbar row,
			// with no separator after it.
			headerRow1.Cells.Add(paragraphbreakButtonCell);
			ShowParagraphBreakButton = showParagraphBreakButton;

			styleButtonCell = StyleCell(EditorDIV.ClientID);
			// The second toolbar row starts with the style, font and size cells that StyleCell,
			// FontCell and SizeCell build for this DIV's id. Each has its own show flag and no
			// separator.
			headerRow2.Cells.Add(styleButtonCell);
			ShowStyleList = showStyleList;

			fontButtonCell = FontCell(EditorDIV.ClientID);
			headerRow2.Cells.Add(fontButtonCell);
			ShowFontList = showFontList;

			fontsizeButtonCell = SizeCell(EditorDIV.ClientID);
			headerRow2.Cells.Add(fontsizeButtonCell);
			ShowFontsizeList = showFontsizeList;

			//Subscript
			subscriptButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('Subscript');" + EditorDIV.ClientID + "saveCurrentState()", strSubscriptText, subscriptImage,"subscriptButton"));
			// Subscript and Superscript follow the standard command pattern and share
			// subsuperscriptSeparatorCell.
			headerRow2.Cells.Add(subscriptButtonCell);

			//Superscript
			superscriptButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('Superscript');" + EditorDIV.ClientID + "saveCurrentState()", strSuperscriptText, superscriptImage, "superscriptButton"));
			headerRow2.Cells.Add(superscriptButtonCell);

			subsuperscriptSeparatorCell = AddSeparator(HeaderRowHeight,SeparatorHeight);
			headerRow2.Cells.Add(subsuperscriptSeparatorCell);
			ShowSubSuperscriptButtons = showSubSuperscriptButtons;

			//Image
			insertimageButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');" + EditorDIV.ClientID + "saveCurrentState();cmdExec('InsertImage')", strInsertImage, imageImage, "imageButton"));
			// Image insertion saves state before cmdExec('InsertImage'), the reverse of the other
			// command buttons. The snapshot is therefore taken before the command runs.
			headerRow2.Cells.Add(insertimageButtonCell);
			ShowInsertImageButton = showInsertImageButton;

			//Table
			inserttableButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');" + EditorDIV.ClientID + "saveCurrentState();" + this.ClientID.ToString() + "ShowTableMenu()", strInsertTable, tableImage, "InsertTableBtn"));
			// The table button saves state, then opens the per-instance table menu through
			// ShowTableMenu. The separator after it is shared with the image button, but
			// ShowInsertImageButton is assigned before that separator exists.
			headerRow2.Cells.Add(inserttableButtonCell); 

			insertimagetableSeparatorCell = AddSeparator(HeaderRowHeight,SeparatorHeight);
			headerRow2.Cells.Add(insertimagetableSeparatorCell);
			ShowInsertTableButton = showInsertTableButton;

			//Hyperlink
			createlinkButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('CreateLink');" + EditorDIV.ClientID + "saveCurrentState()", strCreateLink, linkImage,"linkButton"));
			headerRow2.Cells.Add(createlinkButtonCell);
			ShowCreateLinkButton = showCreateLinkButton;

			//Insert Hr
			insertHrButtonCell = AddCellAttributes(CreateCommandButton("setActiveEditor('" + EditorDIV.ClientID + "');cmdExec('InsertHorizontalRule');" + EditorDIV.ClientID + "saveCurrentState()", strHorizontalRow, hrImage, "hrButton"));
			// The link and horizontal-rule buttons end the second row with no trailing separator.
			headerRow2.Cells.Add(insertHrButtonCell);
			ShowInsertHRButton = showInsertHRButton;

			// Border attributes for the tab image of the current mode: border=0 in the classic
			// style, otherwise a 1px border colored rgb(0,32,128) through an inline style.
			string goingsembeddedtable = "border=0 ";

			if (designstyle != DESIGN_STYLE_CLASSIC)
				goingsembeddedtable = "style='border-color:rgb(0,32,128)' border='1px' ";

			//Tab 
			string tab1 = "<table id=" + this.ClientID.ToString() + "switchtable cellspacing=0 cellpadding=0 border='0px' width=\"100%\">";
			// Mode-tab strip: a full-width table whose id is this.ClientID plus switchtable. The
			// spacer image path is the fixed site-root /images/Spacer.gif, not imagesLocation.
			tab1 += "\t<tr>";
			tab1 += "\t\t<td><img src=\"/images/Spacer.gif\" width=\"20\" height=\"1\">";
	
			// With ShowModeTabs false, the left cell holds only the spacer. Otherwise two tab
			// images are emitted: the tab for the current mode (normal when isHTMLMode is false)
			// uses its On image and goingsembeddedtable's border, the other uses its Off image.
			// Only an enabled control gives them ids and onclick handlers calling setMode(false)
			// or setMode(true).
			if (ShowModeTabs)
			{
				if (!isHTMLMode)
				{
					if (Enabled)
					{
						tab1 += "\t\t<SPAN style='cursor:hand'><img src='" + normalTabOn + "' " + goingsembeddedtable + "alt='' id='" + EditorDIV.ClientID + "normaltab' name='normaltab1' onclick=\"setActiveEditor('" + EditorDIV.ClientID + "');" + this.ClientID.ToString() + "setMode(false)\"></SPAN>";
						tab1 += "<SPAN style='cursor:hand'><img src='" + htmlTabOff + "' border='0px' alt='' id='" + EditorDIV.ClientID + "htmltab' name='htmltab1' onclick=\"setActiveEditor('" + EditorDIV.ClientID + "');" + this.ClientID.ToString() + "setMode(true)\"></SPAN>";
					}
					else
					{
						// A disabled control shows the same tab images without ids or handlers, so
						// the mode cannot be switched from the page.
						tab1 += "\t\t<SPAN style='cursor:hand'><img src='" + normalTabOn + "' " + goingsembeddedtable + "alt=''></SPAN>";
						tab1 += "<SPAN style='cursor:hand'><img src='" + htmlTabOff + "' border='0px' alt=''></SPAN>";
					}
				}
				else
				{
					if (Enabled)
					{
						tab1 += "\t\t<SPAN style='cursor:hand'><img src='" + normalTabOff + "' border='0px' alt='' id='" + EditorDIV.ClientID + "normaltab' name='normaltab1' onclick=\"setActiveEditor('" + EditorDIV.ClientID + "');" + this.ClientID.ToString() + "setMode(false)\"></SPAN>";
						tab1 += "<SPAN style='cursor:hand'><img src='" + HtmlTabOn + "' " + goingsembeddedtable + " border='0' alt='' id='" + EditorDIV.ClientID + "htmltab' name='htmltab1' onclick=\"setActiveEditor('" + EditorDIV.ClientID + "');" + this.ClientID.ToString() + "setMode(true)\"></SPAN>";
					}
					else
					{
						tab1 += "\t\t<SPAN style='cursor:hand'><img src='" + normalTabOff + "' border='0px' alt=''></SPAN>";
						tab1 += "<SPAN style='cursor:hand'><img src='" + HtmlTabOn + "' " + goingsembeddedtable + " border='0px' alt=''></SPAN>";
					}
				}
			}

			tab1 += "\t\t</td>";
			// The right cell holds a small gray link that calls the global about() function.
			tab1 += "\t\t<td align='right'>";
			tab1 += "\t\t<a href='javascript:about()' style='text-decoration:none;color:gray;'><span style='font-family:Arial;font-size:10px;'>EasyWebEdit &copy; 2003&nbsp;</span></a>";
			tab1 += "\t\t</td>";
			tab1 += "\t</tr>";
			tab1 += "</table>";

			// The finished strip goes into row 3 of the outer table.
			maincell3.Controls.Add(new LiteralControl(tab1));

			//TableMenu
			string [,] tableoption = new string[11,4];
			// Table menu definition, one row per entry: [i,0] is the action name passed to
			// parent.TableAction, [i,1] the id of the row's icon img, [i,2] the icon URL, and
			// [i,3] the label used as both tooltip and visible text. Entries 0 to 2 open dialogs,
			// so their labels get an ellipsis.
			tableoption[0,0] = "ShowInsertTable"; 
			tableoption[0,1] = "insertTable1";
			tableoption[0,2] = tableDownImage;
			tableoption[0,3] = strInsertTable + "...";
			tableoption[1,0] = "ModifyTable"; 
			tableoption[1,1] = "modifyTable2";
			tableoption[1,2] = modifytableImage;
			tableoption[1,3] = strEditTableProperties + "...";
			tableoption[2,0] = "ModifyCell"; 
			tableoption[2,1] = "modifyCell2";
			tableoption[2,2] = modifycellImage;
			tableoption[2,3] = strEditCellProperties + "...";
			tableoption[3,0] = "InsertColAfter"; 
			tableoption[3,1] = "colAfter2";
			tableoption[3,2] = insertColAfter;
			tableoption[3,3] = strInsertColumnRight;
			tableoption[4,0] = "InsertColBefore"; 
			tableoption[4,1] = "colBefore2";
			// Insert-column-left reuses the insert-column-right icon, and insert-row-below (entry
			// 6) reuses the insert-row-above icon.
			tableoption[4,2] = insertColAfter;
			tableoption[4,3] = strInsertColumnLeft;
			tableoption[5,0] = "InsertRowAbove"; 
			tableoption[5,1] = "rowAbove2";
			tableoption[5,2] = insertRowAbove;
			tableoption[5,3] = strInsertRowAbove;
			tableoption[6,0] = "InsertRowBelow"; 
			tableoption[6,1] = "rowBelow2";
			tableoption[6,2] = insertRowAbove;
			tableoption[6,3] = strInsertRowBelow;
			tableoption[7,0] = "DeleteRow"; 
			tableoption[7,1] = "deleteRow2";
			tableoption[7,2] = deleteRow;
			tableoption[7,3] = strDeleteRow;
			tableoption[8,0] = "DeleteCol"; 
			tableoption[8,1] = "deleteCol2";
			tableoption[8,2] = deleteCol;
			tableoption[8,3] = strDeleteColumn;
			tableoption[9,0] = "IncreaseColspan"; 
			tableoption[9,1] = "increaseSpan2";
			tableoption[9,2] = increaseColspan;
			tableoption[9,3] = strIncreaseColumnSpan;
			tableoption[10,0] = "DecreaseColspan"; 
			tableoption[10,1] = "decreaseSpan2";
			tableoption[10,2] = decreaseColspan;
			tableoption[10,3] = strDecreaseColumnSpan; 
	
			// Menu container: a hidden DIV whose id is the editing DIV's client id plus tableMenu,
			// holding a full-width table styled with TableStyle and TableBackcolor. The inner id
			// tablemenutable is not prefixed and is identical in every editor instance.
			TableMenuTable = "<DIV ID='" + EditorDIV.ClientID + "tableMenu' STYLE=\"display:none\""
				+ "><table " 
				+ "ID=\"tablemenutable\" border=\"0\" cellspacing=\"0\" cellpadding=\"0\" width=\"100%\"" 
				+ " style=\"" + TableStyle + "\"" 
				+ " bgcolor=\"" + TableBackcolor + "\"" 
				+ ">";

			// GetUpperBound(0) is 10, so the loop emits all 11 entries in order. Handlers call
			// functions on parent, so they resolve only where the markup runs in a window whose
			// parent defines button_over, button_out, button_down and TableAction.
			for (int i = 0; i <= tableoption.GetUpperBound(0); i++) 
			{ 
				// Each row has a 21x21 icon cell styled with TableCol1Style and a label cell of
				// TableMenuWidth styled with TableCol2Style. The label goes raw into title="..."
				// and the cell text, so a double quote in a translation would end the title
				// attribute.
				TableMenuRow = "  <tr onMouseOver=\"parent.button_over(this);\" "
					+ "onMouseOut=\"parent.button_out(this);\" "
					+ "onMouseDown=\"parent.button_down(this);\" "
					+ "onClick=\"parent.TableAction('" + tableoption[i,0] + "')\" "
					+ "title=\"" + tableoption[i,3] + "\"> " 
					+ "\t<td width=\"21\" height=\"21\"" 
					+ " style=\"cursor: hand; font:8pt tahoma; " + TableCol1Style + "\">" 
					+ "<img id=" + tableoption[i,1] + " border=\"0\" src=\"" + tableoption[i,2] + "\" align=\"absmiddle\"></td>"
					+ "   <td width='" + TableMenuWidth + "' style=\"cursor: hand; font:" + TableMenuTableFontsize + "pt tahoma; " + TableCol2Style + "\"" 
					+ ">" 
					+ "       &nbsp;" + tableoption[i,3] + "&nbsp; </td>"
					+ "  </tr>";
				
				TableMenuTable += TableMenuRow;
				
				// A 5-high divider row follows entries 2, 4, 6 and 8. This splits the menu into
				// groups 0-2 (dialogs), 3-4 (columns), 5-6 (rows), 7-8 (deletions) and 9-10
				// (span): 11 entries plus 4 dividers make 15 rows. The divider image is fixed at
				// 140 wide whatever TableMenuWidth is.
				if (i == 2 || i == 4 || i == 6 || i == 8)
				{
					TableMenuTable = TableMenuTable 
										+ "<tr height=5>"
										+ "\t<td width=\"21\" height=\"5\""
										+ " style=\"" + TableCol1Style + "\"" 
										+ "><img border=\"0\" src='" + imagesLocation + "/Spacer.gif' align=\"absmiddle\"></td>"
										+ " <td align=center><img src='" + imagesLocation + "/vertical_spacer.gif' width=\"140\" height=\"2\"></td>"
										+ " </tr>";
				}
			} 

			// The menu table and DIV are closed, and the markup is added as a literal child after
			// the outer table.
			TableMenuTable += "</table></div>";
			this.Controls.Add(new LiteralControl(TableMenuTable));

			//ColorMenu
			string[,] colours = new string[14,10];
			// Palette of 14 rows by 10 columns of six-digit hex RGB codes, rendered row by row in
			// index order. Some codes appear twice (FF0000 at [0,0] and [10,0], for example), and
			// each occurrence becomes its own swatch.
			colours[0,0] = "FF0000";
			colours[0,1] = "FFFF00";
			colours[0,2] = "00FF00";
			colours[0,3] = "00FFFF";
			colours[0,4] = "0000FF";
			colours[0,5] = "FF00FF";
			colours[0,6] = "FFFFFF";
			colours[0,7] = "F5F5F5";
			colours[0,8] = "DCDCDC";
			colours[0,9] = "FFFAFA";
			colours[1,0] = "D3D3D3";
			colours[1,1] = "C0C0C0";
			colours[1,2] = "A9A9A9";
			colours[1,3] = "808080";
			colours[1,4] = "696969";
			colours[1,5] = "000000";
			colours[1,6] = "2F4F4F";
			colours[1,7] = "708090";
			colours[1,8] = "778899";
			colours[1,9] = "4682B4";
			colours[2,0] = "4169E1";
			colours[2,1] = "6495ED";
			colours[2,2] = "B0C4DE";
			colours[2,3] = "7B68EE";
			colours[2,4] = "6A5ACD";
			colours[2,5] = "483D8B";
			colours[2,6] = "191970";
			colours[2,7] = "000080";
			colours[2,8] = "00008B";
			colours[2,9] = "0000CD";
			colours[3,0] = "1E90FF";
			colours[3,1] = "00BFFF";
			colours[3,2] = "87CEFA";
			colours[3,3] = "87CEEB";
			colours[3,4] = "ADD8E6";
			colours[3,5] = "B0E0E6";
			colours[3,6] = "F0FFFF";
			colours[3,7] = "E0FFFF";
			colours[3,8] = "AFEEEE";
			colours[3,9] = "00CED1";
			colours[4,0] = "5F9EA0";
			colours[4,1] = "48D1CC";
			colours[4,2] = "00FFFF";
			colours[4,3] = "40E0D0";
			colours[4,4] = "20B2AA";
			colours[4,5] = "008B8B";
			colours[4,6] = "008080";
			colours[4,7] = "7FFFD4";
			colours[4,8] = "66CDAA";
			colours[4,9] = "8FBC8F";
			colours[5,0] = "3CB371";
			colours[5,1] = "2E8B57";
			colours[5,2] = "006400";
			colours[5,3] = "008000";
			colours[5,4] = "228B22";
			colours[5,5] = "32CD32";
			colours[5,6] = "00FF00";
			colours[5,7] = "7FFF00";
			colours[5,8] = "7CFC00";
			colours[5,9] = "ADFF2F";
			colours[6,0] = "98FB98";
			colours[6,1] = "90EE90";
			colours[6,2] = "00FF7F";
			colours[6,3] = "00FA9A";
			colours[6,4] = "556B2F";
			colours[6,5] = "6B8E23";
			colours[6,6] = "808000";
			colours[6,7] = "BDB76B";
			colours[6,8] = "B8860B";
			colours[6,9] = "DAA520";
			colours[7,0] = "FFD700";
			colours[7,1] = "F0E68C";
			colours[7,2] = "EEE8AA";
			colours[7,3] = "FFEBCD";
			colours[7,4] = "FFE4B5";
			colours[7,5] = "F5DEB3";
			colours[7,6] = "FFDEAD";
			colours[7,7] = "DEB887";
			colours[7,8] = "D2B48C";
			colours[7,9] = "BC8F8F";
			colours[8,0] = "A0522D";
			colours[8,1] = "8B4513";
			colours[8,2] = "D2691E";
			colours[8,3] = "CD853F";
			colours[8,4] = "F4A460";
			colours[8,5] = "8B0000";
			colours[8,6] = "800000";
			colours[8,7] = "A52A2A";
			colours[8,8] = "B22222";
			colours[8,9] = "CD5C5C";
			colours[9,0] = "F08080";
			colours[9,1] = "FA8072";
			colours[9,2] = "E9967A";
			colours[9,3] = "FFA07A";
			colours[9,4] = "FF7F50";
			colours[9,5] = "FF6347";
			colours[9,6] = "FF8C00";
			colours[9,7] = "FFA500";
			colours[9,8] = "FF4500";
			colours[9,9] = "DC143C";
			colours[10,0] = "FF0000";
			colours[10,1] = "FF1493";
			colours[10,2] = "FF00FF";
			colours[10,3] = "FF69B4";
			colours[10,4] = "FFB6C1";
			colours[10,5] = "FFC0CB";
			colours[10,6] = "DB7093";
			colours[10,7] = "C71585";
			colours[10,8] = "800080";
			colours[10,9] = "8B008B";
			colours[11,0] = "9370DB";
			colours[11,1] = "8A2BE2";
			colours[11,2] = "4B0082";
			colours[11,3] = "9400D3";
			colours[11,4] = "9932CC";
			colours[11,5] = "BA55D3";
			colours[11,6] = "DA70D6";
			colours[11,7] = "EE82EE";
			colours[11,8] = "DDA0DD";
			colours[11,9] = "D8BFD8";
			colours[12,0] = "E6E6FA";
			colours[12,1] = "F8F8FF";
			colours[12,2] = "F0F8FF";
			colours[12,3] = "F5FFFA";
			colours[12,4] = "F0FFF0";
			colours[12,5] = "FAFAD2";
			colours[12,6] = "FFFACD";
			colours[12,7] = "FFF8DC";
			colours[12,8] = "FFFFE0";
			colours[12,9] = "FFFFF0";
			colours[13,0] = "FFFAF0";
			colours[13,1] = "FAF0E6";
			colours[13,2] = "FDF5E6";
			colours[13,3] = "FAEBD7";
			colours[13,4] = "FFE4C4";
			colours[13,5] = "FFDAB9";
			colours[13,6] = "FFEFD5";
			colours[13,7] = "FFF5EE";
			colours[13,8] = "FFF0F5";
			colours[13,9] = "FFE4E1";

			// ColorMenuRow is reused three ways: first as the header row, then rebuilt for each
			// palette row, and finally as the None footer row.
			string ColorMenuTable = "";
			// The header cell's fixed id color is what every swatch handler passes as its first
			// argument. It is not prefixed, so each editor on a page renders a cell with this id.
			string ColorMenuRow = "<tr><td colspan='10' id=color style='height=20px;font-family: verdana; font-size:12px;'>&nbsp;</td></tr>";

			// Palette container: a hidden DIV with the editing DIV's client id plus colorMenu,
			// holding a bordered table styled with TableStyle and TableBackcolor.
			ColorMenuTable = "<DIV ID='" + EditorDIV.ClientID + "colorMenu' STYLE=\"display:none\""
				+ "><table cellpadding='1' cellspacing='5' border='1' bordercolor='#666666' style='cursor: hand;font-family: Verdana; font-size: 7px; " 
				+ TableStyle + "' "
				+ "bgcolor='" + TableBackcolor + "'>";

			ColorMenuTable += ColorMenuRow;

			// The outer loop runs over 14 rows (GetUpperBound(0) is 13) and the inner loop over 10
			// columns (GetUpperBound(1) is 9), giving 140 swatches.
			for (int i = 0; i <= colours.GetUpperBound(0); i++)
			{
				ColorMenuRow = "<tr>";
				
				for (int x = 0; x <= colours.GetUpperBound(1); x++)
				{
					// Each swatch sets its background to # plus its code and its size to
					// ColorTableCellSize. Hover calls parent.showColor with the header cell and
					// the swatch. A click calls the per-instance doColor on parent with only the
					// header cell, not the swatch.
					ColorMenuRow += "<td style='height=" + ColorTableCellSize + ";background-color:#" + colours[i,x] + ";width=" + ColorTableCellSize + "' onMouseOver='parent.showColor(color,this)' onClick='parent." + this.ClientID.ToString() + "doColor(color)'>&nbsp;</td>";
				}

				ColorMenuRow += "</tr>";
				ColorMenuTable += ColorMenuRow;
			}

			// The footer row uses the same hover and click handlers. Its text is the literal None
			// rather than strNone, so it is not translated.
			ColorMenuRow = "<tr><td colspan='10' style='height=15px;font-family: verdana; font-size:10px;' onMouseOver='parent.showColor(color,this)' onClick='parent." + this.ClientID.ToString() + "doColor(color)'>&nbsp;None</td></tr>";

			ColorMenuTable += ColorMenuRow;
			ColorMenuTable += "</table></div>";
			// The palette is added after the table menu, before the dialogs.
			this.Controls.Add(new LiteralControl(ColorMenuTable));

			//INSERT TABLE 
			TableDialog = "<DIV ID='" + EditorDIV.ClientID + "TableDialog' border=0 style='position: absolute; display: none; visibility: hidden; width: " + DialogWidth + "; height: 300'>"
				+ "<table bgColor='" + System.Drawing.ColorTranslator.ToHtml(DialogBackColor2) + "' border='0' width='" + DialogWidth + "' cellspacing='0' cellpadding='" + DialogCellpadding + "' style='" + DialogStyle + "' id='tabledialog'>"
				+ "<tr> "
				+ "<td bgColor='" + System.Drawing.ColorTranslator.ToHtml(DialogBackColor) + "' colSpan='7'> "
				+ "<table><tr><td><img src='" + tableImage + "' border='0'></td><td><B><FONT face=Arial color='" + DialogTitleFontColor + "'>" + strInsertTable + "</FONT></B></td></tr></table>  "
				+ "</td> "
				+ "</tr>"
				+ "\t<tr> "
				+ "<td>&nbsp;&nbsp;</td> "
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strRows + ":</FONT></td> "
				+ "<td colSpan='2'><INPUT id='" + EditorDIV.ClientID + "rows' size='1' name='txtRows' value='3'></td> "
				+ "<td>&nbsp;&nbsp;</td> "
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strColumns + ":</FONT></td> "
				+ "<td><INPUT id='" + EditorDIV.ClientID + "columns' size='1' name='txtCols' value='3'></td> "
				+ "</tr>"
				+ "\t<tr> "
				+ "<td>&nbsp;&nbsp;</td>"
				+ "<td colSpan='6'> <B><FONT face=Arial color=black size=" + DialogFontsize + ">" + strTableAttributes + ":</FONT> </B> "
				+ "</td> "
				+ "</tr>"
				+ "\t<tr> "
				+ "<td>&nbsp;&nbsp;</td>"
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strWidth + ":</FONT></td> "
				+ "<td><INPUT id='" + EditorDIV.ClientID + "tablewidth' size='1' name='txtWidth' value='100'></td> "
				+ "</td> "
				+ "<td><INPUT type='radio' name='" + EditorDIV.ClientID + "rdoWidthtype' value='percent' checked><FONT face=Arial color=black size=" + DialogFontsize + ">%</FONT></td> "
				+ "<td>&nbsp;&nbsp;</td> "
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strAlignment + ":</FONT>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</td> "
				+ "<td> "
				+ "<SELECT id='" + EditorDIV.ClientID + "alignment' name='txtAlignment'> "
				+ "<OPTION value='left' selected>" + strLeft + "</OPTION><OPTION value='center'>" + strCenter + "</OPTION><OPTION value='right'>" + strRight + "</OPTION></SELECT> "
				+ "</td> "
				+ "</tr>"
				+ "\t<tr> "
				+ "<td>&nbsp;&nbsp;</td>"
				+ "<td></td> "
				+ "<td></td> "
				+ "</td> "
				+ "<td><INPUT type='radio' name='" + EditorDIV.ClientID + "rdoWidthtype' value='pixels'><FONT face=Arial color=black size=" + DialogFontsize + ">px</FONT></td> "
				+ "<td>&nbsp;&nbsp;</td> "
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strBorderSize + ": </FONT></td> "
				+ "<td><INPUT id='" + EditorDIV.ClientID + "bordersize' size='1' name='txtBordersize' value='0'></td> "
				+ "</tr>"
				+ "\t<tr> "
				+ "<td>&nbsp;&nbsp;</td>"
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strBackgroundColor + ":</FONT></td> "
				+ "<td colSpan='2'><SELECT id='" + EditorDIV.ClientID + "backgroundcolor'>" + GetColorDropDown() + "</td> "
				+ "<td>&nbsp;&nbsp;</td> "
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strCellPadding + ":</FONT></td> "
				+ "<td><INPUT id='" + EditorDIV.ClientID + "cellpadding' size='1' name='txtCellpadding' value='0'></td> "
				+ "</tr>"
				+ "\t<tr> "
				+ "<td>&nbsp;&nbsp;</td>"
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strBorderColor + ":</FONT></td> "
				+ "<td colSpan='2'><SELECT id='" + EditorDIV.ClientID + "bordercolor'>" + GetColorDropDown() + "</td> "
				+ "<td>&nbsp;&nbsp;</td> "
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strCellSpacing + ":</FONT></td> "
				+ "<td><INPUT id='" + EditorDIV.ClientID + "cellspacing' size='1' name='txtCellspacing' value='0'></td> "
				+ "</tr>"
				+ "<tr> "
				+ "<td colspan='4'align='right'><INPUT style='" + TableStyle + "' onclick=\"setActiveEditor('" + EditorDIV.ClientID + "');onInsertTableButtonClick(" + EditorDIV.ClientID + "bordersize.value," + EditorDIV.ClientID + "columns.value," + EditorDIV.ClientID + "rows.value," + EditorDIV.ClientID + "tablewidth.value," + EditorDIV.ClientID + "backgroundcolor.value," + EditorDIV.ClientID + "bordercolor.value," + EditorDIV.ClientID + "cellspacing.value," + EditorDIV.ClientID + "cellpadding.value," + EditorDIV.ClientID + "alignment.value," + EditorDIV.ClientID + "rdoWidthtype[0].checked);" + EditorDIV.ClientID + "saveCurrentState();\" type='button' value='" + strInsertTable + "'></td> "
				+ "<td>&nbsp;&nbsp;</td> "
				+ "<td colspan='2'><INPUT style='" + TableStyle + "' onclick=\"setActiveEditor('" + EditorDIV.ClientID + "');ShowDialog('TableDialog', false);\" type='button' value='" + strCancel + "'></td> "
				+ "</tr></table></DIV>";

			// Insert-table dialog, hidden and absolutely positioned, with id equal to the DIV's
			// client id plus TableDialog. Defaults are 3 rows, 3 columns, width 100 with percent
			// checked, left alignment, and border, padding and spacing 0. The insert button passes
			// border size, columns, rows, width, background color, border color, cellspacing,
			// cellpadding, alignment and rdoWidthtype[0].checked (true for percent) to
			// onInsertTableButtonClick. Any edit must keep that argument order. Inputs are read
			// through their ids as script globals.
			this.Controls.Add(new LiteralControl(TableDialog));

			//EDIT TABLE 
			EditTableDialog = "<DIV ID='" + EditorDIV.ClientID + "EditTableDialog' border=0 style='position: absolute; display: none; visibility: hidden; width: " + DialogWidth + "; height: 300'>"
				+ "<table bgColor='" + System.Drawing.ColorTranslator.ToHtml(DialogBackColor2) + "' border='0' width='" + DialogWidth + "' cellspacing='0' cellpadding='" + DialogCellpadding + "' style='" + DialogStyle + "' id='edittabledialog'>"
				+ "<tr> "
				+ "<td bgColor='" + System.Drawing.ColorTranslator.ToHtml(DialogBackColor) + "' colSpan='7'> "
				+ "<table><tr><td><img src='" + modifytableImage + "' border='0'></td><td><B><FONT face=Arial color=black size=" + DialogFontsize + " color='" + DialogTitleFontColor + "'>" + strEditTableProperties + "</FONT></B></td></tr></table>  "
				+ "</td> "
				+ "</tr>"
				+ "\t<tr> "
				+ "<td>&nbsp;&nbsp;</td>"
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strWidth + ":</FONT></td> "
				+ "<td><INPUT id='" + EditorDIV.ClientID + "edittablewidth' size='1' name='txtWidth'></td> "
				+ "</td> "
				+ "<td></td> "
				+ "<td>&nbsp;&nbsp;</td> "
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strCellPadding + ":</FONT>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</td> "
				+ "<td> "
				+ "<INPUT id='" + EditorDIV.ClientID + "edittablecellpadding' size='1' name='txtCellPadding'>&nbsp;&nbsp; "
				+ "</td> "
				+ "</tr>"
				+ "\t<tr> "
				+ "<td>&nbsp;&nbsp;</td>"
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strHeight + ":</FONT></td> "
				+ "<td><INPUT id='" + EditorDIV.ClientID + "edittableheight' size='1' name='txtHeight'></td> "
				+ "</td> "
				+ "<td></td> "
				+ "<td>&nbsp;&nbsp;</td> "
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strCellSpacing + ":</FONT>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</td> "
				+ "<td> "
				+ "<INPUT id='" + EditorDIV.ClientID + "edittablecellspacing' size='1' name='txtCellSpacing'> "
				+ "</td> "
				+ "</tr>"
				+ "\t<tr> "
				+ "<td>&nbsp;&nbsp;</td>"
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strBackgroundColor + ":</FONT></td> "
				+ "<td colSpan='2'><SELECT id='" + EditorDIV.ClientID + "edittablebackgroundcolor'>" + GetColorDropDown() + "</td> "
				+ "<td>&nbsp;&nbsp;</td> "
				+ "<td> "
				+ "<FONT face=Arial color=black size=" + DialogFontsize + ">" + strBorder + ":</FONT>&nbsp;&nbsp;&nbsp;&nbsp; </td>"
				+ "<td><INPUT id='" + EditorDIV.ClientID + "edittableborder' size='1' name='txtBorderWidth'></td> "
				+ "</tr>"
				+ "<tr> "
				+ "<td colspan='4'align='right'><INPUT style='" + TableStyle + "' onclick=\"setActiveEditor('" + EditorDIV.ClientID + "');onModifyTableButtonClick(" + EditorDIV.ClientID + "edittablewidth.value," + EditorDIV.ClientID + "edittableheight.value," + EditorDIV.ClientID + "edittablecellpadding.value," + EditorDIV.ClientID + "edittablecellspacing.value," + EditorDIV.ClientID + "edittablebackgroundcolor.value," + EditorDIV.ClientID + "edittableborder.value);" + EditorDIV.ClientID + "saveCurrentState();\" type='button' value='" + strApply +"'></td> "
				+ "<td>&nbsp;&nbsp;</td> "
				+ "<td colspan='2'><INPUT style='" + TableStyle + "' onclick=\"setActiveEditor('" + EditorDIV.ClientID + "');ShowDialog('EditTableDialog',false);\" type='button' value='" + strCancel + "'></td> "
				+ "</tr></table></DIV>";

			// Edit-table dialog in the same frame as the insert dialog. Its width, height,
			// cellpadding, cellspacing, background color and border fields have no default value
			// in this markup. Apply passes them to onModifyTableButtonClick in that order, then
			// records an undo step. Cancel hides the dialog through ShowDialog('EditTableDialog',
			// false).
			this.Controls.Add(new LiteralControl(EditTableDialog));

			//EDIT TABLE CELL
			CellDialog = "<DIV ID='" + EditorDIV.ClientID + "CellDialog' border=0 style='position: absolute; display: none; visibility: hidden; width: " + DialogWidth + "; height: 300'>"
				+ "<table bgColor='" + System.Drawing.ColorTranslator.ToHtml(DialogBackColor2) + "' border='0' width='" + DialogWidth + "' cellspacing='0' cellpadding='" + DialogCellpadding + "' style='" + DialogStyle + "' id='celldialog'>"
				+ "<tr> "
				+ "<td bgColor='" + System.Drawing.ColorTranslator.ToHtml(DialogBackColor) + "' colSpan='7'> "
				+ "<table><tr><td><img src='" + modifycellImage + "' border='0'></td><td><B><FONT face=Arial color=black size=" + DialogFontsize + " color='" + DialogTitleFontColor + "'>" + strEditCellProperties + "</FONT></B></td></tr></table>  "
				+ "</td> "
				+ "</tr>"
				+ "\t<tr> "
				+ "<td>&nbsp;&nbsp;</td>"
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strWidth + ":</FONT></td> "
				+ "<td><INPUT id='" + EditorDIV.ClientID + "cellwidth' size='1' name='txtWidth'></td> "
				+ "</td> "
				+ "<td></td> "
				+ "<td>&nbsp;&nbsp;</td> "
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strHeight + ":</FONT>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</td> "
				+ "<td>  <INPUT id='" + EditorDIV.ClientID + "cellheight' size='1' name='txtHeight'></td> "
				+ "</tr>"
				+ "\t<tr> "
				+ "<td>&nbsp;&nbsp;</td>"
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strBackgroundColor + ":</FONT></td> "
				+ "<td>  <SELECT id='" + EditorDIV.ClientID + "cellbackgroundcolor'>" + GetColorDropDown() + "</td> "
				+ "</td> "
				+ "<td></td> "
				+ "<td>&nbsp;&nbsp;</td> "
				+ "<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strHorizontalAlignment + ":</FONT>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</td> "
				+ "<td> "
				+ "<SELECT id='" + EditorDIV.ClientID + "cellhoralignment' name='txtHorAlignment'> "
				+ "<OPTION value='None'>" + strNone + "</OPTION><OPTION value='Left'>" + strLeft + "</OPTION><OPTION value='Center'>" + strCenter + "</OPTION><OPTION value='Right'>" + strRight + "</OPTION></SELECT> "
				+ "</td> "
				+ "</tr>"
				+ "<tr> "
				+ "<td colspan='4'align='right'><INPUT style='" + TableStyle + "' onclick=\"setActiveEditor('" + EditorDIV.ClientID + "');onModifyTableCellButtonClick(" + EditorDIV.ClientID + "cellwidth.value," + EditorDIV.ClientID + "cellheight.value," + EditorDIV.ClientID + "cellbackgroundcolor.value," + EditorDIV.ClientID + "cellhoralignment.value);" + EditorDIV.ClientID + "saveCurrentState();\" type='button' value='" + strApply + "'></td> "
				+ "<td>&nbsp;&nbsp;</td> "
				+ "<td colspan='2'><INPUT style='" + TableStyle + "' onclick=\"setActiveEditor('" + EditorDIV.ClientID + "');ShowDialog('CellDialog', false);\" type='button' value='" + strCancel + "'></td> "
				+ "</tr></table></DIV>";

			// Edit-cell dialog: width, height, background color and a horizontal alignment list.
			// The list values are None, Left, Center and Right, capitalized unlike the lowercase
			// values of the table and image lists. Apply passes width, height, color and alignment
			// to onModifyTableCellButtonClick, then records an undo step.
			this.Controls.Add(new LiteralControl(CellDialog));

			//INSERT IMAGE
			Control imageDialog2 = new Control();
			// The image dialog is a plain Control holding literal fragments around a live
			// ImageFilePicker, because the picker must be a real child control to render itself.
			// Tags opened in one literal are closed in a later one, so the fragments form valid
			// HTML only together and in this order.
			imageDialog2.Controls.Add(new LiteralControl("<DIV ID='" + EditorDIV.ClientID + "ImageDialog' border=0 style='position: absolute; display: none; visibility: hidden; width: " + DialogWidth + "; height: 300'>"));
			imageDialog2.Controls.Add(new LiteralControl("<table bgColor='" + System.Drawing.ColorTranslator.ToHtml(DialogBackColor2) +  "' border='0' width='" + DialogWidth + "' cellspacing='0' cellpadding='" + DialogCellpadding + "' style='" + DialogStyle + "' id='imagedialog'>"));
			imageDialog2.Controls.Add(new LiteralControl("<tr> <td bgColor='" + System.Drawing.ColorTranslator.ToHtml(DialogBackColor) + "' colSpan='5'> <table><tr><td><img src='" + imageImage + "' border='0'></td><td><B><FONT face=Arial color='" + DialogTitleFontColor + "'>" + strInsertImage + "</FONT></B></td></tr></table> </td> </tr>"));
			// The image-source cell stays open here. The picker renders inside it, and the next
			// literal closes the cell and row.
			imageDialog2.Controls.Add(new LiteralControl("<tr> <td width='2'></td> <td colSpan='4'><FONT face=Arial color=black size=" + DialogFontsize + ">" + strImageSource + ":</FONT>"));

			//Image File Picker
			ImageFilePicker.BrowseImageURL = imagesLocation + "/browse.gif";
			// The picker takes this control's file-manager settings: the browse icon under
			// imagesLocation, file manager URL, upload folder, directory creation, deletion
			// rights, allowed extensions, size limit and upload permission.
			ImageFilePicker.FileManagerURL = fileManager;
			ImageFilePicker.UploadDir = fileUploadDir;
			ImageFilePicker.AllowCreateDirs = AllowDirectoryCreation;
			ImageFilePicker.AllowDeleteFilesAndDirs = AllowFileDeletion;
			ImageFilePicker.AllowedUploadFileExts = AllowedUploadFileExtensions;
			ImageFilePicker.UploadSizeLimit = MaxUploadSize;
			ImageFilePicker.AllowUpload = AllowFileUpload;
			// The picker is enabled whatever the editor's own Enabled value is.
			ImageFilePicker.Enabled = true;
			// imageDialog2 is a plain Control and adds no naming prefix, so ID imgsrc gives the
			// picker the client id this.ClientID plus _imgsrc. The insert button reads exactly
			// that name below, so changing either side breaks the link.
			ImageFilePicker.ID = "imgsrc";
			imageDialog2.Controls.Add(ImageFilePicker);

			imageDialog2.Controls.Add(new LiteralControl(" </td> </tr>"));
			// The alt-text input starts empty and is read by id when Insert is clicked.
			imageDialog2.Controls.Add(new LiteralControl("<tr> <td></td> <td colSpan='4'><FONT face=Arial color=black size=" + DialogFontsize + ">" + strAlternativeText + ":</FONT><INPUT id='" + EditorDIV.ClientID + "alttxt' size='20' name='txtAltTxt' value=''> </td> </tr>"));
			// The ids and names imageheigth and txtHeigth are used as spelled; the insert button
			// reads the input by this id.
			imageDialog2.Controls.Add(new LiteralControl("<tr> <td></td> <td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strHeight + ":</FONT></td><td><INPUT id='" + EditorDIV.ClientID + "imageheigth' size='1' name='txtHeigth'></td> <td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strHorizontalSpace + ":</FONT></td> <td> <INPUT id='" + EditorDIV.ClientID + "imagehorspace' size='1' name='txtHorSpace'> </td> </tr>"));
			imageDialog2.Controls.Add(new LiteralControl("<tr> <td></td> <td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strWidth + ":</FONT></td><td><INPUT id='" + EditorDIV.ClientID + "imagewidth' size='1' name='txtWidth'></td> <td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strVerticalSpace + ":</FONT></td> <td> <INPUT id='" + EditorDIV.ClientID + "imagevertspace' size='1' name='txtVertSpace'> </td> </tr>"));
			imageDialog2.Controls.Add(new LiteralControl("<tr> <td></td><td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strAlignment + ":</FONT></td><td> <SELECT id='" + EditorDIV.ClientID + "imgalignment' name='txtAlignment'> <OPTION value='left' selected>" + strLeft + "</OPTION><OPTION value='center'>" + strCenter + "</OPTION><OPTION value='right'>" + strRight + "</OPTION></SELECT> </td>   " +
																"<td><FONT face=Arial color=black size=" + DialogFontsize + ">" + strBorderSize + ":</FONT></td> <td><INPUT id='" + EditorDIV.ClientID + "imgbordersize' size='1' name='txtBordersize' value='0'></td> </tr>"));
			imageDialog2.Controls.Add(new LiteralControl("<tr> <td></td><td colSpan='4'></td> </tr>"));
			// Insert passes source, alt text, width, height, horizontal space, vertical space,
			// border size and alignment to onInsertImageButtonClick in that order, then records an
			// undo step. Width comes before height here, although the dialog shows height first.
			imageDialog2.Controls.Add(new LiteralControl("<tr> <td></td><td colSpan='2' align='right'><INPUT style='" + TableStyle + "' onclick=\"setActiveEditor('" + EditorDIV.ClientID + "');onInsertImageButtonClick(" + this.ClientID + "_imgsrc.value," + EditorDIV.ClientID + "alttxt.value," + EditorDIV.ClientID + "imagewidth.value," + EditorDIV.ClientID + "imageheigth.value," + EditorDIV.ClientID + "imagehorspace.value," + EditorDIV.ClientID + "imagevertspace.value," + EditorDIV.ClientID + "imgbordersize.value," + EditorDIV.ClientID + "imgalignment.value);" + EditorDIV.ClientID + "saveCurrentState();\" type='button' value='" + strInsertImage + "'></td> " +
																													"<td colSpan='2'><INPUT style='" + TableStyle + "' onclick=\"setActiveEditor('" + EditorDIV.ClientID + "');ShowDialog('ImageDialog', false);\" type='button' value='" + strCancel + "'></td> </tr>"));
			imageDialog2.Controls.Add(new LiteralControl("</table>"));
			imageDialog2.Controls.Add(new LiteralControl("</DIV>"));

			// The image dialog is added after the literal dialogs and renders last among them.
			Controls.Add(imageDialog2);

			//Hidden fields holding the editor state
			this.Page.RegisterHiddenField(this.ClientID.ToString() + "HTMLCONTENT", "");
			// Four hidden fields named from this.ClientID (HTMLCONTENT, guidelineson, paragraphon,
			// ishtmlmode) are registered empty, so any value posted back in them was written by
			// client script. Registering them goes through this.Page, so this method needs the
			// control to be on a page.
			this.Page.RegisterHiddenField(this.ClientID.ToString() + "guidelineson","");
			this.Page.RegisterHiddenField(this.ClientID.ToString() + "paragraphon","");
			this.Page.RegisterHiddenField(this.ClientID.ToString() + "ishtmlmode","");
			// A hidden, absolutely positioned contentEditable div with the fixed id myTempArea,
			// not prefixed per instance.
			Controls.Add(new LiteralControl("<div id='myTempArea' STYLE='position: absolute;visibility:hidden' contentEditable></div>"));
			// Client script is added last, after every id and element it refers to has been set up
			// in this call.
			AddClientScript();
		}

	}
}
