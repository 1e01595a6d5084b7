/*
 * A user control that edits rectangle display settings through two colour pickers and three text
 * boxes, backed by one RectangleDisplaySettings instance owned by the control. Assigning
 * DisplaySettings copies the given values into that instance and pushes them into the inputs
 * through UpdateUi. Any user edit raises DisplaySettingsChanged, but the owned settings change
 * only when SaveDisplaySettingsFromUi is called. UpdateUi and both change handlers share the
 * isUpdatingUi flag, so refreshes done in code do not raise the event.
 */
using System;
using System.Windows.Forms;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.GUI.Events;

namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
    /// <summary>
    /// 長方形の表示設定編集用のコントロール
    /// </summary>
    public partial class RectangleDisplaySettingsControl : UserControl
    {
        /// <summary>
        /// Created once in the constructor and never replaced, so the reference returned by the
        /// DisplaySettings getter sees every later save.
        /// </summary>
        private readonly RectangleDisplaySettings displaySettings;
        /// <summary>
        /// True only while UpdateUi is writing into the inputs; both handlers check it before
        /// raising DisplaySettingsChanged.
        /// </summary>
        private bool isUpdatingUi;

        /// <summary>
        /// 表示設定が変更されたときに発生するイベント
        /// </summary>
        public event EventHandler DisplaySettingsChanged;

        /// <summary>
        /// グループボックスのタイトルプロパティへのアクセス
        /// </summary>
        public string Title
        {
            get => groupBox.Text;
            set => groupBox.Text = value;
        }

        /// <summary>
        /// 表示設定プロパティ。
        /// 設定を書き換えると、UI も更新される。
        /// </summary>
        public RectangleDisplaySettings DisplaySettings
        {
            get => displaySettings;
            set
            {
                // Copies into the owned instance instead of keeping the caller's object, so later
                // saves never write into the object the caller passed.
                displaySettings.CopyFrom(value);
                UpdateUi();
            }
        }

        /// <summary>
        /// コンストラクタ。
        /// </summary>
        public RectangleDisplaySettingsControl()
        {
            components = null;

            InitializeComponent();

            strokeColorPicker.AlphaBindingEnable = false;
            fillColorPicker.AlphaBindingEnable = false;
            isUpdatingUi = false;

            // 各子コントロールの ValueChange イベントを一括処理できるように
            // 委譲先を配線
            strokeColorPicker.ColorChanged += OnInputColorChanged;
            strokeWeightTextBox.TextChanged += OnInputTextChanged;
            fillColorPicker.ColorChanged += OnInputColorChanged;
            strokeOpacityTextBox.TextChanged += OnInputTextChanged;
            fillOpacityTextBox.TextChanged += OnInputTextChanged;

            // 表示設定クラスを初期化し、UI もその値を表すように更新
            displaySettings = new RectangleDisplaySettings();
            // Must run after displaySettings is created because UpdateUi reads it; the handlers
            // are already wired, but the flag keeps them silent.
            UpdateUi();
        }

        /// <summary>
        /// UI の更新を行います。
        /// </summary>
        private void UpdateUi()
        {
            // UI 更新中に表示設定変更イベントが発生しないよう、
            // フラグを利用
            isUpdatingUi = true;

            // Each assignment below fires TextChanged or ColorChanged synchronously, which is why
            // the flag is set first.
            strokeWeightTextBox.Text = displaySettings.StrokeWeight.ToString();
            strokeOpacityTextBox.Text = displaySettings.StrokeOpacity.ToString();
            fillColorPicker.Color = CalvobexColor.ConvertToDrawingColor(displaySettings.FillColor);
            fillOpacityTextBox.Text = displaySettings.FillOpacity.ToString();
            strokeColorPicker.Color = CalvobexColor.ConvertToDrawingColor(displaySettings.StrokeColor);

            isUpdatingUi = false;
        }

        /// <summary>
        /// 色の変更を通知するハンドラ。
        /// </summary>
        /// <param name="sender">送信元</param>
        /// <param name="e">イベント引数</param>
        private void OnInputColorChanged(object sender, ColorChangedEventArgs e)
        {
            if (!isUpdatingUi)
                DisplaySettingsChanged?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// 入力値の変更を通知するハンドラ。
        /// </summary>
        /// <param name="sender">送信元</param>
        /// <param name="e">イベント引数</param>
        private void OnInputTextChanged(object sender, EventArgs e)
        {
            if (!isUpdatingUi)
                DisplaySettingsChanged?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// UI 状態に応じて、対応する表示設定クラスを更新するメソッド
        /// </summary>
        public void SaveDisplaySettingsFromUi()
        {
            // 入力値のバリデーションのため、文字列型の入力値を
            // 表示設定クラスの値に
            // マージする前に一度数値型に変換しています。

            // 入力欄の値を数値型に変換
            // 0 〜 1 の数値であることが必要
            if (string.IsNullOrEmpty(strokeOpacityTextBox.Text))
                throw new Exception("線画の透明度が取得出来ません。半角数字で入力して下さい。");

            // Parsing follows the current culture; for example "0.5" gives 0.5, while "abc" fails.
            // Clearing the box fires TextChanged outside UpdateUi, so DisplaySettingsChanged is
            // raised before the exception propagates.
            if (!double.TryParse(strokeOpacityTextBox.Text, out var strokeOpacity))
            {
                strokeOpacityTextBox.Text = "";
                throw new Exception("正しい数値を入力して下さい。（0 〜 1 の数値）");
            }

            // Both bounds are inclusive: 0 and 1 pass, 1.01 and -0.1 are rejected.
            if (strokeOpacity < 0 || strokeOpacity > 1)
            {
                strokeOpacityTextBox.Text = "";
                throw new Exception("正しい数値を入力して下さい。（0 〜 1 の数値）");
            }

            // 入力欄の値を数値型に変換
            // 1 〜 10 の数値であることが必要
            if (string.IsNullOrEmpty(strokeWeightTextBox.Text))
                throw new Exception("線画の太さが取得出来ません。半角数字で入力して下さい。");

            if (!int.TryParse(strokeWeightTextBox.Text, out var strokeWeight))
            {
                strokeWeightTextBox.Text = "";
                throw new Exception("正しい数値を入力して下さい。（0 〜 10 の数値）");
            }

            // Inclusive range, so 1 and 10 pass while 0 and 11 clear the box and throw.
            if (strokeWeight < 1 || strokeWeight > 10)
            {
                strokeWeightTextBox.Text = "";
                throw new Exception("正しい数値を入力して下さい。（0 〜 10 の数値）");
            }

            // 入力欄の値を数値型に変換
            // 0 〜 1 の数値であることが必要
            if (string.IsNullOrEmpty(fillOpacityTextBox.Text))
                throw new Exception("塗りつぶしの不透明度が取得出来ません。半角数字で入力して下さい。");

            if (!double.TryParse(fillOpacityTextBox.Text, out var fillOpacity))
            {
                fillOpacityTextBox.Text = "";
                throw new Exception("正しい数値を入力して下さい。（0 〜 1 の数値）");
            }

            if (fillOpacity < 0 || fillOpacity > 1)
            {
                fillOpacityTextBox.Text = "";
                throw new Exception("正しい数値を入力して下さい。（0 〜 1 の数値）");
            }

            // 出来上がった表示設定クラスをマージ
            displaySettings.StrokeColor = CalvobexColor.ConvertFrom(strokeColorPicker.Color);
            displaySettings.FillColor = CalvobexColor.ConvertFrom(fillColorPicker.Color);

            displaySettings.StrokeWeight = strokeWeight;

            displaySettings.StrokeOpacity = strokeOpacity;

            displaySettings.FillOpacity = fillOpacity;
        }
    }
}
